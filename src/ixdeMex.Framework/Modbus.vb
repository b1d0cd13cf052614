Option Strict On
Option Explicit On
Imports ixdeMex.Framework.CommsV2

Public Class Modbus

    'translated from a python example

    Protected Connections As New List(Of ixdeMex.Framework.CommsV2.TCPClient)
    Protected TransactionID As UInt16 = 0

    Public Function GetResponse(host As String, port As Integer, slaveAddress As Byte, functionCode As ModbusFunctionCode, registerAddress As UInt16, registersRequired As UInt16) As Task(Of ModbusResponse)

        'See if an existing connection is available:
        Dim currConn As TCPClient = Me.Connections.Where(Function(x) x.RemoteHost = host AndAlso x.RemotePort = port).FirstOrDefault
        If currConn Is Nothing Then
            'ok, create a new connection:
            Dim newConn As New TCPClient
            newConn.RemoteHost = host
            newConn.RemotePort = port
            newConn.ConnectSynchronously = False
            AddHandler newConn.StatusChanged, AddressOf Me.ConnectionStatusChanged
            AddHandler newConn.RawDataReceived, AddressOf Me.RawDataReceived
            newConn.Start()
            Me.Connections.Add(newConn)
            currConn = newConn
        End If
        'Block until connection is completed:
        Dim iter As Integer
        Do While iter < 10000 AndAlso currConn.Status <> ConnectionStatus.Connected
            Threading.Thread.Sleep(100)
            iter += 100
        Loop
        If currConn.Status <> ConnectionStatus.Connected Then
            Throw New ModbusException("Error: Modbus connection status is not 'Connected'.")
        End If

        'Build a request:
        Me.TransactionID = CUShort((CInt(Me.TransactionID) + 1) And &HFFFF)
        Dim requestBytes() As Byte = Me.BuildRequest(Me.TransactionID, slaveAddress, functionCode, registerAddress, registersRequired)

        'Build a transaction record to keep track of request/response:
        Dim newTransaction As New ModbusTransaction
        newTransaction.TransactionID = Me.TransactionID
        newTransaction.RequestEpoch = Now.ToUniversalTime
        newTransaction.RequestBytes = requestBytes
        newTransaction.CompletionSource = New TaskCompletionSource(Of ModbusResponse)
        Me.PendingTransactions.Add(newTransaction)
        'Remove any orphaned requests from the pending transaction list:
        Dim sweepTime As DateTime = Now.ToUniversalTime
        For Each orphan As ModbusTransaction In Me.PendingTransactions.Where(Function(x) sweepTime.Subtract(x.RequestEpoch).Ticks >= (TimeSpan.TicksPerSecond * 60)).ToList()
            orphan.CompletionSource.TrySetException(New ModbusException("Error: Modbus request timed out."))
        Next
        Me.PendingTransactions.RemoveAll(Function(x) sweepTime.Subtract(x.RequestEpoch).Ticks >= (TimeSpan.TicksPerSecond * 60))

        'bang it out:
        currConn.Send(requestBytes)

        'now we wait for the task to complete (set by the "RawDataReceived" event)...
        Return newTransaction.CompletionSource.Task

    End Function

    Public Class ModbusTransaction
        Public Property TransactionID As UInt16
        Public Property RequestEpoch As DateTime
        Public Property RequestBytes As Byte()
        Public Property CompletionSource As TaskCompletionSource(Of ModbusResponse)
    End Class

    Protected Property PendingTransactions As New List(Of Modbus.ModbusTransaction)

    Protected Sub RawDataReceived(sender As ixdeMex.Framework.CommsV2.IConnection, newData() As Byte)
        Try
            'Build the response object:
            Dim modbusResp As New ModbusResponse
            'MBAP
            modbusResp.TransactionID = BitConverter.ToUInt16({newData(1), newData(0)}, 0)
            modbusResp.SlaveID = newData(6)
            'Modbus PDU
            modbusResp.FunctionCode = newData(7)
            If modbusResp.FunctionCode >= 128 Then
                'exception
                modbusResp.ExceptionType = CType(newData(8), ModbusExceptionCode)
            Else
                Dim cnt As Byte = newData(8)
                Dim data(cnt - 1) As Byte
                Array.Copy(newData, 9I, data, 0I, CInt(cnt))
                modbusResp.Data = data
            End If

            'Now look for the associated transaction:
            Dim currTrans As ModbusTransaction = Me.PendingTransactions.Where(Function(x) x.TransactionID = modbusResp.TransactionID).FirstOrDefault
            If currTrans IsNot Nothing Then
                'yup, set the result on the task to pass it back to the requesting code:
                currTrans.CompletionSource.SetResult(modbusResp)
                Me.PendingTransactions.RemoveAll(Function(x) x.TransactionID = modbusResp.TransactionID)
            End If

        Catch ex As Exception
            If newData IsNot Nothing AndAlso newData.Length >= 2 Then
                Dim failedID As UInt16 = BitConverter.ToUInt16({newData(1), newData(0)}, 0)
                Dim failedTrans As ModbusTransaction = Me.PendingTransactions.Where(Function(x) x.TransactionID = failedID).FirstOrDefault
                If failedTrans IsNot Nothing Then
                    failedTrans.CompletionSource.TrySetException(ex)
                    Me.PendingTransactions.Remove(failedTrans)
                End If
            End If
        End Try
    End Sub

    Protected Sub ConnectionStatusChanged(sender As ixdeMex.Framework.CommsV2.IConnection, newStatus As ixdeMex.Framework.CommsV2.ConnectionStatus)

    End Sub

    Protected Function BuildRequest(transID As UInt16, slaveAddress As Byte, functionCode As ModbusFunctionCode, registerAddress As UInt16, registersRequired As UInt16) As Byte()
        Dim output As New List(Of Byte)

        'add in the fixed pair of bytes in the MBAP
        'that represent a Modbus Transaction ID to be used for synchronization.
        output.AddRange(BitConverter.GetBytes(transID).Reverse)

        ' the next pair of bytes in the MBAP are always zero:
        output.AddRange({0, 0})

        ' next pair (always 6) indicates the # of bytes to follow:
        output.AddRange({0, 6})

        'now the following six bytes follow:
        output.Add(slaveAddress)
        output.Add(CByte(functionCode))
        output.AddRange(BitConverter.GetBytes(registerAddress).Reverse)
        output.AddRange(BitConverter.GetBytes(registersRequired).Reverse)

        Return output.ToArray()

    End Function

    Enum ModbusFunctionCode As Byte
        Unknown = &H0
        ReadCoils = &H1
        ReadDiscreteInputs = &H2
        ReadHoldingRegisters = &H3
        ReadInputRegisters = &H4
    End Enum

    Enum ModbusExceptionCode As Byte
        Illegal_Code = &H1
        Illegal_Address = &H2
        Illegal_Data_Value = &H3
        Server_Failure = &H4
        Acknowledge = &H5
        Server_Busy = &H6
        Gateway_Problem_A = &H7
        Gateway_Problem_B = &H8
    End Enum

End Class

Public Class ModbusResponse
    Public Property ReceivedEpoch As DateTime
    Public Property TransactionID As UInt16
    Public Property SlaveID As Byte
    Public Property FunctionCode As Byte
    Public Property ExceptionType As Modbus.ModbusExceptionCode
    Public Property Data As Byte()
End Class

Public Class ModbusException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
