using System.Windows.Forms;
using UnversionedData;
using UnversionedData.BDT;
using UnversionedData.Validation;
using Common;
using Common.Class;
using Common.DataType;
using Common.Networking;
using Common.States;
using Common.Static.Managers;
using Controls;

namespace BDTManager
{
    /// <summary>
    /// Values are written as a byte into the block, so they must keep these numbers.
    /// </summary>
    public enum DimensionType
    {
        FixedWidth = 0,
        VariableWidth = 1,
        VariablePoint = 3
    }

    /// <summary>
    /// These values are sent as one byte. BothEnabled equals OverflowEnabled plus UnderflowEnabled.
    /// </summary>
    public enum OverUnderFlow
    {
        BothDisabled = 0,
        OverflowEnabled = 1,
        UnderflowEnabled = 4,
        BothEnabled = 5
    }
}
