using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Acts on the BDT plug-in's windows as a user would. Runs in the plug-in's AppDomain (AppDomain.DoCallBack), on the
/// thread that opened the window; results go back as strings through the domain's data slots.
/// </summary>
public static class BDTWindow
{
    private static Form Records
    {
        get { return Application.OpenForms.OfType<BDTManager.BDTRecords>().Single(); }
    }

    private static T Find<T>(Form Window, string Name) where T : Control
    {
        return (T)Window.Controls.Find(Name, true).Single();
    }

    private static void Result(string Name, string Value)
    {
        AppDomain.CurrentDomain.SetData(Name, Value);
    }

    /// <summary>Opens a modal dialog; a timer of this thread acts on it once the dialog's loop runs.</summary>
    private static void OnModal(Action Open, Action<Form> Act)
    {
        using (Timer Ticks = new Timer { Interval = 50 })
        {
            Ticks.Tick += (Sender, E) =>
            {
                Form Dialog = Application.OpenForms.Cast<Form>().LastOrDefault(F => F.Modal);
                if (Dialog != null)
                {
                    Ticks.Stop();
                    Act(Dialog);
                }
            };
            Ticks.Start();
            Open();
        }
    }

    // The grid's text of each file, as the window shows it.
    private static string Rows()
    {
        DataGridView Grid = Find<DataGridView>(Records, "dgvBDTFiles");
        return string.Join(" | ", Grid.Rows.Cast<DataGridViewRow>().Select(R => ((string)R.Cells["dgvtxtBDTRecord"].FormattedValue).Replace("\r\n", " ")));
    }

    private static void ClickCell(string Column, int Row)
    {
        DataGridView Grid = Find<DataGridView>(Records, "dgvBDTFiles");
        typeof(BDTManager.BDTRecords).GetMethod("dgvBDTFiles_CellContentClick", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(Records, new object[] { Grid, new DataGridViewCellEventArgs(Grid.Columns[Column].Index, Row) });
    }

    /// <summary>Closes the window as its close box does, on the thread that runs its message loop.</summary>
    public static void Close()
    {
        Form Window = Records;
        Window.Invoke(new Action(Window.Close));
    }

    public static void ShownRows()
    {
        Result("Rows", Rows());
    }

    /// <summary>Add: a file under a block ID with no definition, then under its own block ID, then OK.</summary>
    public static void Add()
    {
        OnModal(() => Find<Button>(Records, "btnAddBDT").PerformClick(), Dialog =>
        {
            Find<TextBox>(Dialog, "txtBDTFile").Text = (string)AppDomain.CurrentDomain.GetData("File");
            Find<TextBox>(Dialog, "txtBlockID").Text = "0xC200";
            Result("Unknown", Find<TextBox>(Dialog, "txtIndex").Text + " " + Find<Button>(Dialog, "btnOK").Enabled);
            Find<TextBox>(Dialog, "txtBlockID").Text = "0xC100";
            Result("Known", Find<TextBox>(Dialog, "txtIndex").Text + " " + Find<Button>(Dialog, "btnOK").Enabled);
            Find<Button>(Dialog, "btnOK").PerformClick();
        });
        Result("Rows", Rows());
    }

    /// <summary>Edit the file of a row: its text replaced, then OK.</summary>
    public static void Edit()
    {
        OnModal(() => ClickCell("dgvbtnEdit", (int)AppDomain.CurrentDomain.GetData("Row")), Dialog =>
        {
            Find<TextBox>(Dialog, "txtBDTFile").Text = (string)AppDomain.CurrentDomain.GetData("File");
            Find<Button>(Dialog, "btnOK").PerformClick();
        });
        Result("Rows", Rows());
    }

    /// <summary>Delete the file of a row, answering Yes to the warning.</summary>
    public static void Delete()
    {
        OnModal(() => ClickCell("dgvbtnDeleteBDT", (int)AppDomain.CurrentDomain.GetData("Row")), Warning =>
        {
            Result("Warning", Warning.Text);
            Warning.DialogResult = DialogResult.Yes;
        });
        Result("Rows", Rows());
    }

    public static void Visible()
    {
        Result("Visible", Records.Visible.ToString());
    }
}
