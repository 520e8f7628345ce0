/*
 * Declares the callback type that receives a command's byte data.
 */
namespace ECMPlugin.Views.Interfaces
{
  public delegate void CommandExecutorV1( IByteDataV1 CommandData );
}
