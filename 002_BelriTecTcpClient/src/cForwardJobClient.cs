/*
 * Tracks the data connections of one forwarding job, defined by a server port, a target port and a
 * target address. It passes each connection's events on to a data logger window taken from the
 * job's grid row. AddDataConnection subscribes the handlers and adds the connection to the list.
 * When that connection raises its disposing event, the handlers are removed and the connection
 * leaves the list. After each add or removal, the new count is raised through
 * evDataConnectionCountChanged. Every logger call is skipped when the row holds no logger.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelveRen;
using MellaVik;
using Microsoft.VisualBasic;

namespace BelriTecTcp_Client
{
    public class cForwardJobClient : cMideViaClass
    {
        /// <summary>
        /// iCnt is the number of connections in the list after the add or removal that raised the
        /// event.
        /// </summary>
        public delegate void evDataConnectionCountChangedEventHandler(cForwardJobClient sender, int iCnt);

        private readonly int m_iServerPort;

        private readonly int m_iTargetPort;

        private readonly string m_sTargetIpa;

        private readonly DataGridViewRow m_oRow;

        private readonly frmDataLogger m_oDataLogger;

        private readonly List<cRcpClntData> m_loRcpClntData;

        public event evDataConnectionCountChangedEventHandler evDataConnectionCountChanged;

        public int ServerPort => m_iServerPort;

        public int TargetPort => m_iTargetPort;

        public string TargetIpa => m_sTargetIpa;

        public cForwardJobClient(int iServerPort, int iTargetPort, string sTargetIpa, DataGridViewRow oRow)
        {
            m_loRcpClntData = new List<cRcpClntData>();
            m_iServerPort = iServerPort;
            m_iTargetPort = iTargetPort;
            m_sTargetIpa = sTargetIpa;
            m_oRow = oRow;
            // Cell 8 must hold a frmDataLogger or null. Null turns off all logging, while any
            // other type makes this cast throw, so the constructor fails.
            m_oDataLogger = (frmDataLogger)oRow.Cells[8].Value;
        }

        /// <summary>
        /// Adding the same connection twice subscribes the handlers twice and lists it twice, so
        /// each of its events is then handled twice.
        /// </summary>
        public void AddDataConnection(cRcpClntData oRcpClntData)
        {
            oRcpClntData.evAesDecoderStatus += AesDecoderStatusHandler;
            oRcpClntData.evDataReceivedFromServer += DataReceivedFromServerHandler;
            oRcpClntData.evDataSentToServer += DataSentToServerHandler;
            oRcpClntData.evNetworkError += NetworkErrorEventHandler;
            oRcpClntData.evDisposing += DisposeDataConnectionEventHandler;
            m_loRcpClntData.Add(oRcpClntData);
            if (m_oDataLogger is not null)
                m_oDataLogger.DataConnectionEstablished(oRcpClntData);
            // The count is raised last, after the connection is in the list and the logger has
            // been told, so subscribers see the updated count.
            evDataConnectionCountChanged?.Invoke(this, m_loRcpClntData.Count);
        }

        private void AesDecoderStatusHandler(cRcpClntData sender, int iTcpIdx, int iAesPacketsDecoded, int iAesBytesDecoded, int iAesBytesWaiting, int iAesNextPacketLength)
        {
            if (m_oDataLogger is not null)
                m_oDataLogger.AesDecoderStatusChanged(sender, iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength);
        }

        private void DataReceivedFromServerHandler(cRcpClntData sender, byte[] aby)
        {
            if (m_oDataLogger is not null)
                m_oDataLogger.DataReceivedFromServer(sender, aby);
        }

        private void DataSentToServerHandler(cRcpClntData sender, byte[] aby)
        {
            if (m_oDataLogger is not null)
                m_oDataLogger.DataSentToServer(sender, aby);
        }

        private void NetworkErrorEventHandler(cRcpClntData sender, cNetworkError oNetworkError)
        {
            if (m_oDataLogger is not null)
            {
                string sCaller = oNetworkError.Caller;
                string sErrorDescription = oNetworkError.ErrorDescription;
                // Both strings are passed by ref, but only Caller is written back afterwards, so a
                // change the logger makes to the description is dropped.
                m_oDataLogger.DataConnectionError(sender, ref sCaller, ref sErrorDescription);
                oNetworkError.Caller = sCaller;
            }
        }

        private void DisposeDataConnectionEventHandler(cRcpClntData sender)
        {
            sender.evAesDecoderStatus -= AesDecoderStatusHandler;
            sender.evDataReceivedFromServer -= DataReceivedFromServerHandler;
            sender.evDataSentToServer -= DataSentToServerHandler;
            sender.evNetworkError -= NetworkErrorEventHandler;
            // Removing all five handlers stops any later event from this sender from reaching the
            // job or its logger.
            sender.evDisposing -= DisposeDataConnectionEventHandler;
            if (m_oDataLogger is not null)
                m_oDataLogger.DataConnectionDisposed(sender);
            // If the sender is not in the list, Remove changes nothing, but the count event is
            // still raised with the unchanged count.
            m_loRcpClntData.Remove(sender);
            evDataConnectionCountChanged?.Invoke(this, m_loRcpClntData.Count);
        }
    }
}
