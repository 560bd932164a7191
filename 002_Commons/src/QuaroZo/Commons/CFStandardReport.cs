/*
 * Forwards report writes, per-module log-level queries and report-file pushes to the native
 * CfTlsBox.dll through cdecl P/Invoke. The class holds no managed state, so every call goes
 * straight to the native side, and any ordering or buffering rules belong there.
 */
using System.Runtime.InteropServices;

namespace QuaroZo.Commons
{
    /// <summary>
    /// QuaroZo标准报告类。
    /// </summary>
    public sealed class CFStandardReport
    {
        /// <summary>
        /// 报告等级。
        /// </summary>
        public enum ReportLevel : int
        {
            /// <summary>
            /// 关闭。
            /// </summary>
            OFF             = 0,
            /// <summary>
            /// 严重。
            /// </summary>
            CRITICAL        = 1,
            /// <summary>
            /// 错误。
            /// </summary>
            ERROR           = 2,
            /// <summary>
            /// 警告。
            /// </summary>
            WARNING         = 3,
            /// <summary>
            /// 信息。
            /// </summary>
            INFO            = 4,
            /// <summary>
            /// 详细。
            /// </summary>
            DETAIL          = 5,
        }

        /// <summary>
        /// The platform loader resolves this file name on the first call to any import, and a load
        /// failure surfaces then rather than at type load.
        /// </summary>
        private const string    PathCfTlsBoxDLL         = "CfTlsBox.dll";

        /// <summary>
        /// No CharSet is given, so both strings use the default string marshaling for DllImport.
        /// </summary>
        [DllImport(PathCfTlsBoxDLL, CallingConvention = CallingConvention.Cdecl)]
        private static extern void _CfTlsBox_WriteCFStandardReport(int lReportLevel, string ModuleName, string ReportMessage);
        [DllImport(PathCfTlsBoxDLL, CallingConvention = CallingConvention.Cdecl)]
        private static extern int _CfTlsBox_GetModuleLogLevel(string ModuleName);
        /// <summary>
        /// With default marshaling the bool crosses as a 4-byte Win32 BOOL.
        /// </summary>
        [DllImport(PathCfTlsBoxDLL, CallingConvention = CallingConvention.Cdecl)]
        private static extern void _CfTlsBox_PushCFReportFiles(bool CheckFlag);

        /// <summary>
        /// 写报告。
        /// </summary>
        /// <param name="reportLevel">报告等级。</param>
        /// <param name="ModuleName">模块名。</param>
        /// <param name="ReportMessage">报告信息。</param>
        public static void Write(ReportLevel reportLevel, string ModuleName, string ReportMessage)
        {
            // The enum's numeric value is passed as is, so WARNING reaches native code as 3.
            _CfTlsBox_WriteCFStandardReport((int)reportLevel, ModuleName, ReportMessage);
        }

        /// <summary>
        /// 获得模块写日志的等级。
        /// </summary>
        /// <param name="moduleName">模块名。</param>
        /// <returns>日志的等级。</returns>
        public static ReportLevel GetModuleLogLevel(string moduleName)
        {
            // The native int is cast without a range check, so a returned 7 gives an undefined
            // ReportLevel instead of an error.
            return (ReportLevel)_CfTlsBox_GetModuleLogLevel(moduleName);
        }

        /// <summary>
        /// 立即推送报告文件。
        /// </summary>
        /// <param name="checkFlag">检查标志。</param>
        public static void PushCFReportFiles(bool checkFlag)
        {
            _CfTlsBox_PushCFReportFiles(checkFlag);
        }
    }
}
