/*
 * Win32 service-control constants as .NET enums: access masks for the service control manager and
 * for single services, start types, error-control levels, control codes and run states. The two
 * access enums are bit flags and combine with `|`. The others hold one value each. ServiceState
 * adds two values of its own below the Windows range.
 */
using System;

namespace TenantManager
{
    /// <summary>
    /// The SCM_ACCESS_RIGHTS Enum
    /// </summary>
    [Flags]
    public enum ScmAccessRights
    {
        /// <summary>
        /// Each SCM right is one bit, so AllAccess works out to 0xF0000 | 0x3F = 0xF003F.
        /// </summary>
        Connect = 0x0001,
        CreateService = 0x0002,
        EnumerateService = 0x0004,
        Lock = 0x0008,
        QueryLockStatus = 0x0010,
        ModifyBootConfig = 0x0020,

        /// <summary>
        /// 0xF0000 is the standard rights required mask (delete, read control, write DAC, write
        /// owner), shared by both access enums.
        /// </summary>
        StandardRightsRequired = 0xF0000,
        AllAccess = (StandardRightsRequired | Connect | CreateService |
                     EnumerateService | Lock | QueryLockStatus | ModifyBootConfig)
    }

    /// <summary>
    /// The SERVICE_ACCESS_RIGHTS Enum
    /// </summary>
    [Flags]
    public enum ServiceAccessRights
    {
        /// <summary>
        /// AllAccess combines the standard rights with the nine bits from QueryConfig to
        /// UserDefinedControl, 0xF0000 | 0x1FF = 0xF01FF; Delete is not among them.
        /// </summary>
        QueryConfig = 0x0001,
        ChangeConfig = 0x0002,
        QueryStatus = 0x0004,
        EnumerateDependants = 0x0008,
        Start = 0x0010,
        Stop = 0x0020,
        PauseContinue = 0x0040,
        Interrogate = 0x0080,
        UserDefinedControl = 0x0100,
        Delete = 0x00010000,

        StandardRightsRequired = 0xF0000,
        AllAccess = (StandardRightsRequired | QueryConfig | ChangeConfig |
                     QueryStatus | EnumerateDependants | Start | Stop | PauseContinue |
                     Interrogate | UserDefinedControl)
    }

    /// <summary>
    /// The SERVICE_BOOT_FLAG Enum
    /// </summary>
    public enum ServiceBootFlag
    {
        /// <summary>
        /// These values follow the Windows start-type numbering, where 0 is a boot-start driver and
        /// 2 is automatic start.
        /// </summary>
        Start = 0x00000000,
        SystemStart = 0x00000001,
        AutoStart = 0x00000002,
        DemandStart = 0x00000003,
        Disabled = 0x00000004
    }

    /// <summary>
    /// The SERVICE_CONTROL Enum
    /// </summary>
    public enum ServiceControl
    {
        /// <summary>
        /// Control codes 1 to 0x0A follow the Windows numbering, so they can be passed unchanged to
        /// a service-control call.
        /// </summary>
        Stop = 0x00000001,
        Pause = 0x00000002,
        Continue = 0x00000003,
        Interrogate = 0x00000004,
        Shutdown = 0x00000005,
        ParamChange = 0x00000006,
        NetBindAdd = 0x00000007,
        NetBindRemove = 0x00000008,
        NetBindEnable = 0x00000009,
        NetBindDisable = 0x0000000A
    }

    /// <summary>
    /// The SERVICE_ERROR Enum
    /// </summary>
    public enum ServiceError
    {
        /// <summary>
        /// Error-control levels map directly to the Windows values from 0 (ignore) to 3 (critical).
        /// </summary>
        Ignore = 0x00000000,
        Normal = 0x00000001,
        Severe = 0x00000002,
        Critical = 0x00000003
    }

    /// <summary>
    /// The SERVICE_STATE Enum
    /// </summary>
    public enum ServiceState
    {
        Unknown = -1, // The state cannot be (has not been) retrieved.
        NotFound = 0, // The service is not known on the host server.
        /// <summary>
        /// Values 1 to 7 match the Windows current-state codes, so a queried status converts
        /// straight to this enum.
        /// </summary>
        Stopped = 1,
        StartPending = 2,
        StopPending = 3,
        Running = 4,
        ContinuePending = 5,
        PausePending = 6,
        Paused = 7
    }
}
