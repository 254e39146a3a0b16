#pragma warning disable 1591

namespace QDV_Web_Installer.My.Resources {
    
    
    /// <summary>
    ///   Lớp ResourceManager được cấu trúc xác thực xuất lớp có kiểu,
    ///   được sử dụng để tra cứu cách bản địa hóa chuỗi, v.v.
    /// </summary>
    // Lớp này được tự động tạo bởi lớp StronglyTypedResourceBuilder
    // thông qua công cụ như ResGen hoặc Visual Studio.
    // Để thêm hoặc giải quyết vấn đề, vui lòng chạy lại ResGen
    // với tùy chọn /str hoặc tạo lại dự án VS của bạn.
    [global::Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    internal sealed class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        /// <summary>
        ///   Trả về thể hiện ResourceManager được cache bởi lớp này.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("QDV_Web_Installer.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Ghi đè thuộc tính CurrentUICulture của luồng hiện tại cho tất cả
        ///   các tra cứu tài nguyên bằng cách sử dụng lớp tài nguyên có kiểu được
        ///   liên kết này.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string ApplicationNotCustomized {
            get {
                return ResourceManager.GetString("ApplicationNotCustomized", resourceCulture);
            }
        }
        
        internal static string CannotCreateDir {
            get {
                return ResourceManager.GetString("CannotCreateDir", resourceCulture);
            }
        }
        
        internal static string CannotCreatePage {
            get {
                return ResourceManager.GetString("CannotCreatePage", resourceCulture);
            }
        }
        
        internal static string CannotCreateTargetDir {
            get {
                return ResourceManager.GetString("CannotCreateTargetDir", resourceCulture);
            }
        }
        
        internal static string CannotCreateTempDir {
            get {
                return ResourceManager.GetString("CannotCreateTempDir", resourceCulture);
            }
        }
        
        internal static string CannotFindRemoteFile {
            get {
                return ResourceManager.GetString("CannotFindRemoteFile", resourceCulture);
            }
        }
        
        internal static string ClickOnceDownloading {
            get {
                return ResourceManager.GetString("ClickOnceDownloading", resourceCulture);
            }
        }
        
        internal static string ConnectionDone {
            get {
                return ResourceManager.GetString("ConnectionDone", resourceCulture);
            }
        }
        
        internal static string ConnectionTimeOut {
            get {
                return ResourceManager.GetString("ConnectionTimeOut", resourceCulture);
            }
        }
        
        internal static string DownloadFailTitle {
            get {
                return ResourceManager.GetString("DownloadFailTitle", resourceCulture);
            }
        }
        
        internal static string Downloading {
            get {
                return ResourceManager.GetString("Downloading", resourceCulture);
            }
        }
        
        internal static string DownloadingComponent {
            get {
                return ResourceManager.GetString("DownloadingComponent", resourceCulture);
            }
        }
        
        internal static string FailWhileClosing {
            get {
                return ResourceManager.GetString("FailWhileClosing", resourceCulture);
            }
        }
        
        internal static string InstallationAborted {
            get {
                return ResourceManager.GetString("InstallationAborted", resourceCulture);
            }
        }
        
        internal static string InstallerIsCheckingSystem {
            get {
                return ResourceManager.GetString("InstallerIsCheckingSystem", resourceCulture);
            }
        }
        
        internal static string InstallWhat {
            get {
                return ResourceManager.GetString("InstallWhat", resourceCulture);
            }
        }
        
        internal static string InstallWhere {
            get {
                return ResourceManager.GetString("InstallWhere", resourceCulture);
            }
        }
        
        internal static string MissingNETFRamework {
            get {
                return ResourceManager.GetString("MissingNETFRamework", resourceCulture);
            }
        }
        
        internal static string NeedPermissions {
            get {
                return ResourceManager.GetString("NeedPermissions", resourceCulture);
            }
        }
        
        internal static string OfficialOrBeta {
            get {
                return ResourceManager.GetString("OfficialOrBeta", resourceCulture);
            }
        }
        
        internal static string PermissionRequired {
            get {
                return ResourceManager.GetString("PermissionRequired", resourceCulture);
            }
        }
        
        internal static string QDV7ContactingServer {
            get {
                return ResourceManager.GetString("QDV7ContactingServer", resourceCulture);
            }
        }
        
        internal static string QDVorProMoPlus {
            get {
                return ResourceManager.GetString("QDVorProMoPlus", resourceCulture);
            }
        }
        
        internal static string Retrying {
            get {
                return ResourceManager.GetString("Retrying", resourceCulture);
            }
        }
        
        internal static string RootAddress {
            get {
                return ResourceManager.GetString("RootAddress", resourceCulture);
            }
        }
        
        internal static string StartingDownloader {
            get {
                return ResourceManager.GetString("StartingDownloader", resourceCulture);
            }
        }
    }
}

#pragma warning restore 1591
