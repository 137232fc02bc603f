// Stand-in for ClickOnce (System.Deployment.Application), which Mono does not have: only the
// members Main uses. This copy of the program is never network-deployed, so nothing here is
// reached past IsNetworkDeployed.
using System;
using System.ComponentModel;

namespace System.Deployment.Application
{
    public enum DeploymentProgressState
    {
        DownloadingDeploymentInformation,
        DownloadingApplicationInformation,
        DownloadingApplicationFiles
    }

    public delegate void CheckForUpdateCompletedEventHandler(object sender, CheckForUpdateCompletedEventArgs e);
    public delegate void DeploymentProgressChangedEventHandler(object sender, DeploymentProgressChangedEventArgs e);

    public class CheckForUpdateCompletedEventArgs : AsyncCompletedEventArgs
    {
        public CheckForUpdateCompletedEventArgs(Exception error, bool cancelled, object userState) : base(error, cancelled, userState) { }
        public Version MinimumRequiredVersion { get; private set; }
        public Version AvailableVersion { get; private set; }
        public bool IsUpdateRequired { get; private set; }
        public bool UpdateAvailable { get; private set; }
        public long UpdateSizeBytes { get; private set; }
    }

    public class DeploymentProgressChangedEventArgs : ProgressChangedEventArgs
    {
        public DeploymentProgressChangedEventArgs(int progressPercentage, object userState) : base(progressPercentage, userState) { }
        public DeploymentProgressState State { get; private set; }
        public long BytesCompleted { get; private set; }
        public long BytesTotal { get; private set; }
    }

    public sealed class ApplicationDeployment
    {
        private ApplicationDeployment() { }

        public static bool IsNetworkDeployed
        {
            // Always false here; ClickOnce gives true for a ClickOnce-deployed application.
            get { return false; }
        }

        public static ApplicationDeployment CurrentDeployment
        {
            get { throw new InvalidOperationException("Application identity is not set."); }
        }

        public Version CurrentVersion { get; private set; }

        public event CheckForUpdateCompletedEventHandler CheckForUpdateCompleted;
        public event DeploymentProgressChangedEventHandler UpdateProgressChanged;
        public event AsyncCompletedEventHandler UpdateCompleted;

        /// <summary>
        /// Empty here and raising no events; ClickOnce checks for or downloads updates and reports
        /// through the events above.
        /// </summary>
        public void CheckForUpdateAsync() { }
        public void CheckForUpdateAsyncCancel() { }
        public void UpdateAsync() { }
    }
}
