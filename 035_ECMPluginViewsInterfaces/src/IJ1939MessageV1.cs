/*
 * Extends the data-link message contract with a J1939 command code, PGN, priority and PGN index.
 * It also defines a proprietary acknowledgment as PID information that carries an ack code.
 */
using ECMPlugin.Views.J1939CommandCodes;
using ECMPlugin.Views.J1939PGNs;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Interface to J1939 Message Class.
  /// </summary>
  public interface IJ1939MessageV1 : IDataLinkMessageV1
  {
    CommandCodes CommandCode
    {
      get;
      set;
    }

    PGN PGN
    {
      get;
      set;
    }

    byte Priority
    {
      get;
      set;
    }

    /// <summary>
    /// PGNIndex has no setter, unlike the other J1939 fields.
    /// </summary>
    int PGNIndex
    {
      get;
    }
  }//End Interface

  public interface IJ1939ProprietaryAckV1 : IPIDInformationV1
  {
    ECMPlugin.Views.J1939Codes.J1939ProprietaryAckCodes Code
    {
      get;
    }
  }
}
