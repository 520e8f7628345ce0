using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using ECMPlugin.Views.Interfaces;

/// <summary>
/// Made in the plug-in's AppDomain: runs that domain's message loop on the thread that opened the plug-in's window
/// (the host's UI thread), and reads and works the window's grids from the test thread through Invoke.
/// </summary>
public class GridDriver : MarshalByRefObject
{
    public override object InitializeLifetimeService() { return null; }

    public void RunMessageLoop() { Application.Run(); }

    private static Form Window
    {
        get
        {
            for (int i = 0; i < 200; i++)
            {
                Form Found = Application.OpenForms.Cast<Form>().FirstOrDefault(F => F.GetType().Name == "frmDiagnosticCodes");
                if (Found != null && Found.IsHandleCreated)
                    return Found;
                Thread.Sleep(50);
            }
            throw new TimeoutException("frmDiagnosticCodes did not open");
        }
    }

    private static T Do<T>(Func<Form, T> Action)
    {
        Form F = Window;
        return (T)F.Invoke(new Func<object>(() => Action(F)));
    }

    private static DataGridView Grid(Form F, string Name) { return (DataGridView)F.Controls.Find(Name, true)[0]; }

    public void ExitMessageLoop() { Do<object>(F => { Application.ExitThread(); return null; }); }

    /// <summary>The number of open diagnostic-code windows and whether the first is visible.</summary>
    public string Windows()
    {
        return Do(F => Application.OpenForms.Cast<Form>().Count(W => W.GetType().Name == F.GetType().Name) + " " + F.Visible);
    }

    /// <summary>Calls the plug-in's ShowDialog or HideDialog on the window's thread, as the host's toolstrip does.</summary>
    public void Show(IPluginV1 Plugin, bool Visible)
    {
        Do<object>(F => { if (Visible) Plugin.ShowDialog(null); else Plugin.HideDialog(); return null; });
    }

    /// <summary>The header texts of the visible columns of a grid.</summary>
    public string[] Columns(string Name)
    {
        return Do(F => Grid(F, Name).Columns.Cast<DataGridViewColumn>().Where(C => C.Visible).OrderBy(C => C.DisplayIndex).Select(C => C.HeaderText).ToArray());
    }

    /// <summary>The rows of a grid as the visible cells' formatted values joined by '|'.</summary>
    public string[] Rows(string Name)
    {
        return Do(F => Grid(F, Name).Rows.Cast<DataGridViewRow>().Where(R => !R.IsNewRow)
            .Select(R => string.Join("|", R.Cells.Cast<DataGridViewCell>().Where(C => C.OwningColumn.Visible).OrderBy(C => C.OwningColumn.DisplayIndex)
                .Select(C => Convert.ToString(C.FormattedValue)))).ToArray());
    }

    /// <summary>Types a value into a cell of the code grid and leaves the cell, as a user does.</summary>
    public void Edit(int Row, string Column, string Text)
    {
        Do<object>(F =>
        {
            DataGridView G = Grid(F, "dgvCodes");
            DataGridViewCell Cell = G.Rows[Row].Cells.Cast<DataGridViewCell>().First(C => C.OwningColumn.HeaderText == Column);
            G.CurrentCell = Cell;
            G.BeginEdit(true);
            G.EditingControl.Text = Text;
            G.CurrentCell = G.Rows[Row].Cells.Cast<DataGridViewCell>().First(C => C.OwningColumn.Visible && C != Cell);
            return null;
        });
    }
}
