using System;
using System.Drawing;

namespace Bellatec.MasterInstaller.BusinessLogic.Installers
{
    /// <summary>What the installer window and InstallTool use of each product's installer.</summary>
    public interface ISTWAppInstaller
    {
        string Name { get; }
        STWInstallActions Action { get; set; }
        STWInstallerState InstallingState { get; set; }
        STWInstallStates CurrentState { get; set; }
        Version InstalledVersion { get; }
        Version SourceVersion { get; }
        string InstallPath { get; set; }
        bool UseCustomInstallPath { get; set; }
        Image ApplicationIcon { get; }
        Image BannerImage { get; }
        string ApplicationDescription { get; }
        string ApplicationEULA { get; }
        int Init();
        int StartInstall(bool Silent);
        bool IsRunning();
    }

    /// <summary>The installed version compared with the one on the media.</summary>
    public enum STWInstallStates { NotInstalled, Existing, Upgradeable, Newer, OutOfDate, Unknown }

    /// <summary>What is done with a product.</summary>
    public enum STWInstallActions { Ignore, NewInstall, Upgrade, Repair, Uninstall }

    /// <summary>Progress of a product's install run.</summary>
    public enum STWInstallerState { Installing, Completed, Failed, Ignored }
}
