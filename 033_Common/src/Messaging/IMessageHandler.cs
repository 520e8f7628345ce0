using ECMPlugin.Views.Interfaces;

namespace Common.Messaging
{
    /// <summary>
    /// Provides a common interface for Message Handling.
    /// </summary>
    public interface IMessageHandler
    {
        /// <summary>
        /// Called by an instantiator that receives an incoming Diagnostic Link Layer
        /// Message and wants that message <c>ToProcess</c>.
        /// </summary>
        /// <param name="MessageToProcess">The Message to be processed.</param>
        void ProcessMessage(IDataLinkMessageV1 MessageToProcess);
    };
}
