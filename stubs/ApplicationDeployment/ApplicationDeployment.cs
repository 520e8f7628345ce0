// Stand-in for System.Deployment.Application.ApplicationDeployment (ClickOnce), missing from
// Mono's System.Deployment. A program here is never launched through ClickOnce, so it is never
// network deployed, and CurrentDeployment throws as the real one does then.
using System;

namespace System.Deployment.Application
{
    public class InvalidDeploymentException : SystemException
    {
        public InvalidDeploymentException(string message) : base(message) { }
    }

    public sealed class ApplicationDeployment
    {
        ApplicationDeployment() { }

        public static bool IsNetworkDeployed { get { return false; } }

        public static ApplicationDeployment CurrentDeployment
        {
            get { throw new InvalidDeploymentException("Application is not installed."); }
        }

        public Uri UpdateLocation { get { return null; } }
        public Uri ActivationUri { get { return null; } }
        public string DataDirectory { get { return null; } }
    }
}
