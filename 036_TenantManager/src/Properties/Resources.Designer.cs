namespace TenantManager.Properties
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    resourceMan = new global::System.Resources.ResourceManager("TenantManager.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static global::System.Drawing.Icon formicon
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("formicon", resourceCulture); }
        }

        internal static global::System.Drawing.Icon TenantActive1
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("TenantActive1", resourceCulture); }
        }

        internal static global::System.Drawing.Icon TenantInActive1
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("TenantInActive1", resourceCulture); }
        }

        internal static global::System.Drawing.Icon TenantDisabled1
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("TenantDisabled1", resourceCulture); }
        }

        internal static global::System.Drawing.Bitmap TenantActive
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("TenantActive", resourceCulture); }
        }

        internal static global::System.Drawing.Bitmap TenantInActive
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("TenantInActive", resourceCulture); }
        }

        internal static global::System.Drawing.Bitmap TenantDisabled
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("TenantDisabled", resourceCulture); }
        }

        internal static string FrmMain_FrmMain_Load_AdminFail
        {
            get { return ResourceManager.GetString("FrmMain_FrmMain_Load_AdminFail", resourceCulture); }
        }

        internal static string FrmMain_FrmMain_Load_Error_setting_up_datagridview_
        {
            get { return ResourceManager.GetString("FrmMain_FrmMain_Load_Error_setting_up_datagridview_", resourceCulture); }
        }

        internal static string FrmMain_btn_editService_Click_Exception
        {
            get { return ResourceManager.GetString("FrmMain_btn_editService_Click_Exception", resourceCulture); }
        }

        internal static string FrmMain_btn_uninstall_Click_Error_uninstalling_service_
        {
            get { return ResourceManager.GetString("FrmMain_btn_uninstall_Click_Error_uninstalling_service_", resourceCulture); }
        }

        internal static string FrmMain_btn_uninstall_Click_Please_select_a_single_service_to_delete_
        {
            get { return ResourceManager.GetString("FrmMain_btn_uninstall_Click_Please_select_a_single_service_to_delete_", resourceCulture); }
        }

        internal static string txt_filter_Validated
        {
            get { return ResourceManager.GetString("txt_filter_Validated", resourceCulture); }
        }

        internal static string FrmEditService_SetEditServiceForm_Exception
        {
            get { return ResourceManager.GetString("FrmEditService_SetEditServiceForm_Exception", resourceCulture); }
        }
    }
}
