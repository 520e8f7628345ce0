/*
 * Names the three kinds of grid edit that GridChanged passes on.
 */
using ECMPlugin.Views.Interfaces;

namespace DiagnosticCodesManager
{
    #region rows

    public enum ChangeType
    {
        Add = 1,
        Update,
        Delete
    }

    #endregion
}
