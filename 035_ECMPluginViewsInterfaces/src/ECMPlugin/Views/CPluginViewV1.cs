using System.Windows.Forms;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views
{
  /// <summary>
  /// This class is declared abstract so that it cannot be instantiated and loaded as a plug-in on its own;
  /// plug-in views derive from it and override the member functions they need.
  /// </summary>
  public abstract class CPluginViewV1
  {
    /// <summary>
    /// Called by the host to hand the plug-in its host, database and settings interfaces.
    /// </summary>
    public virtual void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
    {
    }//End Member Function

    /// <summary>
    /// Plug-ins can, and do, create resources that they need to release when they are done.  Override this virtual 
    /// function to release them.
    /// </summary>
    public virtual void Dispose()
    {
    }//End Member Function

    /// <summary>
    /// This is where the plug-in is to report whether it can process a given message or not.  If the plug-in has determined that it cannot process the
    /// message this function is to return false.  This in turn allows the host to call other views that may be capable of processing the message.  If the
    /// plug-in can process this message it is to return true.
    /// </summary>
    /// <param name="MessageToProcess">The incoming message to be examined.</param>
    /// <returns>True = plug-in can process this message; 
    ///          False = plug-in cannot process this message.</returns>
    public virtual bool CanProcessMessage( IDataLinkMessageV1 MessageToProcess )
    {
      // Returning false by default lets the host pass each message to other views unless a plug-in
      // opts in.
      return( false );
    }//End Member Function

    /// <summary>
    /// When the host determines that a view can process a given message it will call this function.  This function
    /// is where the view is to process its portion of the message.  
    /// </summary>
    /// <param name="MessageToProcess">The incoming message to be examined.</param>
    /// <returns>ContinueProcessingMessage when other views may still process the message, StopProcessingThisMessage
    /// when the message has been handled completely, or MessageProcessingError if the plug-in is unable to
    /// process this message for whatever reason.</returns>
    public virtual MessageProcessingInstructions ProcessMessage( IDataLinkMessageV1 MessageToProcess )
    {
      // The default lets other views keep processing the message, so a view that overrides only
      // CanProcessMessage does not stop the chain.
      return( MessageProcessingInstructions.ContinueProcessingMessage );
    }//End Member Function

    /// <summary>
    /// Plug-in views that can be used as a dialog should override this member function to show their dialog.
    /// </summary>
    /// <param name="Parent">Window that owns the dialog.</param>
    public virtual void ShowDialog( IWin32Window Parent )
    {
    }//End Member Function

    /// <summary>
    /// Returns the state of the Use as a dialog flag which indicates that the plug-in is capable of being used as a dialog.
    /// </summary>
    /// <returns>True = Plug-In CAN be used as a dialog; False = Plug-In CANNOT be used as a dialog</returns>
    public virtual bool IsDialog()
    {
      // The default reports no dialog, so the host should not call ShowDialog on a view that does
      // not override both members.
      return( false );
    }//End Member Function

    /// <summary>
    /// Provides an interface for forcing the plug-in to hide its GUI if it has one.
    /// </summary>
    public virtual void HideDialog()
    {
    }//End Member Function

  }//End Class

}//End NameSpace
