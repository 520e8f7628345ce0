using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// Made in the plug-in's AppDomain: works the windows' controls from the test thread through Invoke, on the thread that
/// opened the plug-in's window and runs the domain's message loop (the host's UI thread).
/// </summary>
public class WindowDriver : MarshalByRefObject
{
    public override object InitializeLifetimeService() { return null; }

    public void ExitMessageLoop() { Do("frmReadGrid", F => { Application.ExitThread(); return null; }); }

    /// <summary>Closes the window as its close box does.</summary>
    public void Close() { Do("frmReadGrid", F => { F.Close(); return null; }); }

    /// <summary>The open window of that class, waiting up to 10 s for it.</summary>
    private static Form Find(string Name)
    {
        for (int i = 0; i < 200; i++)
        {
            Form Found = Application.OpenForms.Cast<Form>().FirstOrDefault(F => F.GetType().Name == Name && F.Visible);
            if (Found != null)
                return Found;
            Thread.Sleep(50);
        }
        throw new TimeoutException(Name + " did not open");
    }

    private static T Control<T>(Form F, string Name) where T : Control { return (T)F.Controls.Find(Name, true)[0]; }

    private static object Do(string Form, Func<Form, object> Action)
    {
        Form F = Find(Form);
        return F.Invoke(new Func<object>(() => Action(F)));
    }

    /// <summary>The grid rows as "PID|Description|ByteValue".</summary>
    public string[] Rows()
    {
        return (string[])Do("frmReadGrid", F => Control<DataGridView>(F, "dgvPIDs").Rows.Cast<DataGridViewRow>().Where(R => !R.IsNewRow)
            .Select(R => R.Cells[1].Value + "|" + R.Cells[2].Value + "|" + R.Cells[3].Value).ToArray());
    }

    /// <summary>Types a byte value into a row's ByteValue cell and leaves the cell, as a user does.</summary>
    public void EditByteValue(int Row, string Text)
    {
        Do("frmReadGrid", F =>
        {
            DataGridView Grid = Control<DataGridView>(F, "dgvPIDs");
            Grid.CurrentCell = Grid.Rows[Row].Cells[3];
            Grid.BeginEdit(true);
            Grid.EditingControl.Text = Text;
            Grid.CurrentCell = Grid.Rows[Row].Cells[1];
            return null;
        });
    }

    public void Select(string ComboBox, string Item)
    {
        Do("frmReadGrid", F =>
        {
            ComboBox Combo = Control<ComboBox>(F, ComboBox);
            Combo.SelectedItem = Combo.Items.Cast<object>().First(I => I.ToString() == Item);
            return null;
        });
    }

    /// <summary>Picks an item of the grid's context menu on a row; the dialog it opens stays open.</summary>
    public void ContextMenu(int Row, string Item)
    {
        Form F = Find("frmReadGrid");
        F.BeginInvoke(new Action(() =>
        {
            DataGridView Grid = Control<DataGridView>(F, "dgvPIDs");
            Grid.CurrentCell = Grid.Rows[Row].Cells[1];
            Grid.ContextMenuStrip.Items.Cast<ToolStripItem>().First(I => I.Name == Item).PerformClick();
        }));
    }

    /// <summary>The qualified data dialog: sets the data text of a row and presses OK.</summary>
    public void QualifiedData(int Row, string Data)
    {
        Do("QualifiedDataGrid", F =>
        {
            Control<DataGridView>(F, "dgvQualifiedData").Rows[Row].Cells[1].Value = Data;
            Control<Button>(F, "btnOkay").PerformClick();
            return null;
        });
    }

    /// <summary>The PID dialog: types the PID and presses OK.</summary>
    public void EnterPID(string Text)
    {
        Do("frmPIDInput", F =>
        {
            F.Controls.OfType<TextBox>().First().Text = Text;
            F.Controls.OfType<Button>().First(B => B.Text == "OK").PerformClick();
            return null;
        });
    }
}
