/*
 * Holds the shared string constants used by the TCP client: protocol names, transmitter role
 * names, key and password strings, a connect reply prefix and a log subdirectory. It also has a
 * helper that moves a file without overwriting an existing destination and reports any failure
 * instead of throwing it.
 */
using System;
using System.IO;
using static MellaVik.MellaVik;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace BelriTecTcp_Client
{


    /// <summary>
    /// The StandardModule attribute makes the class act as a module, so its constants and its
    /// static helper are used without a class prefix.
    /// </summary>
    [StandardModule]
    internal sealed class Parameter
    {

        public const string cnstCtrlProtocolName = "REMOTE_TCP_RCP";
        public const string cnstDataProtocolName = "REMOTE_TCP_DATA";
        public const string cnstDataTransmitterServer = "TcpDataTransmitterServer";
        public const string cnstDataTransmitterClient = "TcpDataTransmitterClient";
        public const string cnstRcpKey = "<RCP_KEY_PLACEHOLDER>";
        public const string MINVER_RCP = "0.0.0.1";

        public const string cnstRcpPwd = "<RCP_PASSWORD_PLACEHOLDER>";
        public const string cnstConnectOk = "connect OK, target=";
        /// <summary>
        /// The trailing backslash lets a file name be appended directly to this relative path.
        /// </summary>
        public const string subdirLog = @"log\";

        public static void MoveFile(ref string sSrcPath, ref string sDstPath)
        {
            try
            {
                if (File.Exists(sSrcPath))
                {
                    // When the destination already exists, the source is not moved, so the
                    // existing destination file is kept unchanged.
                    if (!File.Exists(sDstPath))
                        File.Move(sSrcPath, sDstPath);
                    // After a successful move the source no longer exists. This call therefore
                    // only removes the source when the move was skipped because the destination
                    // already existed.
                    File.Delete(sSrcPath);
                }
            }

            catch (Exception error)
            {
                // Any I/O error is reported at critical level and not rethrown, so the caller
                // cannot tell whether the file was moved.
                MideVia_Msg(null, MSGLEVEL.msgCRIT, "AccVmsGlobal", "MoveFile(" + sSrcPath + ", " + sDstPath + ") results in " + error.ToString());
            }
        }
        
    }
}
