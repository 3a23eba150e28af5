// STAND-IN for System.Deployment's ApplicationDeployment (ClickOnce), which Mono does not have.
// This program is never network-deployed here: IsNetworkDeployed is false and CurrentDeployment
// throws, as the real class does outside a ClickOnce deployment.
using System;

namespace System.Deployment.Application
{
    public class InvalidDeploymentException : SystemException
    {
        public InvalidDeploymentException(string message) : base(message) { }
    }

    public sealed class ApplicationDeployment
    {
        private ApplicationDeployment() { }

        public static bool IsNetworkDeployed => false;

        public static ApplicationDeployment CurrentDeployment =>
            throw new InvalidDeploymentException("Application identity is not set.");

        public Uri ActivationUri => null;

        public Uri UpdateLocation => null;
    }
}
