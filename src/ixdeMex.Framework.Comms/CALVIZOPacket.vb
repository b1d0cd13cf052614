Imports System.Collections.Generic
Imports System.Text

Public Class CALVIZOPacket

Private _PacketType As MessageType
Private _PayloadFormat As PayloadFormat
Private _TransactionID As Long
Private _PayloadBytes() As Byte

Private shared readonly _SyncBytes as Byte() = {&HAA,&H44,&H12}
Private Shared ReadOnly _ReservedBytes as Byte() = new byte(15){}

      Public Shared Function HasSyncBytes(ByVal bytes As IList(Of  Byte)) As Boolean
          Return (bytes(0) = _SyncBytes(0) AndAlso bytes(1) = _SyncBytes(1) AndAlso bytes(2) = _SyncBytes(2))
      End Function

      ''' <summary>Parse a Byte array to construct a CALVIZOPacket object.</summary>
      ''' <param name="bytes">Byte array of data atleast 33 bytes long.</param>
      ''' <returns>A newly constructed CALVIZOPacket</returns>
      ''' <remarks>If the byte array is less than 33 bytes long, we will get an exception.</remarks>
      Public Shared Function FromBytes(ByVal bytes() As Byte) As CALVIZOPacket

          ' Parse the basic data
          Dim PacketType As MessageType = ParsePacketType(bytes)
          Dim PayloadFormat As PayloadFormat = ParsePayloadFormat(bytes)
          Dim TransactionID As Long = ParseTransactionID(bytes)

          ' Create the packet
          Dim NewPacket As New CALVIZOPacket(PacketType, PayloadFormat, TransactionID)

          ' Parse the rest of the payload
          Dim PayloadLength As Integer = ParsePayloadLength(bytes)
          ReDim NewPacket.PayloadBytes(PayloadLength - 1)
          Array.Copy(bytes, 33, NewPacket.PayloadBytes, 0, NewPacket.PayloadBytes.Length)

          ' Return what we've made
          Return NewPacket
      End Function

      Public Shared Function ParsePacketType(ByVal bytes() As Byte) As MessageType
          Return CType(bytes(3), MessageType)
      End Function

      Public Shared Function ParsePayloadFormat(ByVal bytes() As Byte) As PayloadFormat
          Return CType(bytes(4), PayloadFormat)
      End Function

      Public Shared Function ParseTransactionID(ByVal bytes() As Byte) As Long
          Return BitConverter.ToInt64(bytes, 9)
      End Function

      Public Shared Function ParsePayloadLength(ByVal bytes() As Byte) As Integer
          Return CInt(BitConverter.ToUInt32(bytes, 5))
      End Function

Public Shared Function ParseBuffer (InputBuffer as List(Of Byte)) as BufferSearchReturnData
	Dim ReturnObject as New BufferSearchReturnData

	While (InputBuffer.Count > 0)

		' Check to see if we have enough data to find the start
		If (InputBuffer.Count < 3) Then
			' Set our return object's remaining buffer and leave the loop
			ReturnObject.RemainingBuffer = InputBuffer
			Return ReturnObject
		End If

		' Start searching for our start bytes
		Dim LookForStartBytes As Boolean = True
		While (LookForStartBytes = True)

			' Check to see if we have enough data
			If (InputBuffer.Count < 3) Then
				' Set our returnObject's remaining buffer and leave
				ReturnObject.RemainingBuffer = InputBuffer
				Return ReturnObject
			End If

			' If we find our start bytes, stop this loop
			If (HasSyncBytes(InputBuffer)) Then
				LookForStartBytes = False
			Else
				' Else remove a byte from our starting point
				InputBuffer.RemoveAt(0)
			End If

		End While

		' Check for our length
		If (InputBuffer.Count < 33) Then
			ReturnObject.RemainingBuffer = InputBuffer
			Return returnObject
		End If

		' Get the length of this packet
		Dim NewBytes() As Byte = InputBuffer.ToArray
		Dim PayloadLength As UInt32 = BitConverter.ToUInt32(NewBytes, 5)
		If (InputBuffer.Count < 33 + PayloadLength + 4) Then
			ReturnObject.RemainingBuffer = InputBuffer
			Return ReturnObject
		End If

		' We can form a good packet
		Dim PacketData(33 + CInt (PayloadLength) + 4 - 1) as Byte
		Array.Copy(NewBytes, 0, PacketData, 0, PacketData.length)
		ReturnObject.FoundStrings.Add (PacketData)
		inputBuffer.RemoveRange(0, PacketData.length)

	End While
	Return ReturnObject
End Function

      Public Sub New(ByVal packetType As MessageType, ByVal payloadFormat As PayloadFormat, ByVal transactionID As Long)
          _PacketType = packetType
	_PayloadFormat = payloadFormat
	_TransactionID = transactionID

      End Sub

Public Readonly Property PacketType() As MessageType
	Get
		Return _PacketType
	End Get
End Property

      Public ReadOnly Property PayloadFormat() As PayloadFormat
	Get
		Return _PayloadFormat
	End Get
End Property

Public ReadOnly Property TransactionID() As Long
	Get	
		Return _TransactionID
	End Get
End Property

Public Property PayloadBytes() As Byte()
	Get
		Return _PayloadBytes
	End Get
	Set(ByVal Value() As Byte)
		_PayloadBytes = Value
	End Set
End Property

Public Function ToBytes () as Byte()
	Dim packetBytes as New List (Of Byte)

	' Copy in the sync and packet flag values
          packetBytes.AddRange(_SyncBytes)
          packetBytes.Add(CType(Me.PacketType, Byte))
          packetBytes.Add(CType(Me.PayloadFormat, Byte))

	' Copy in the rest of the values
	packetBytes.AddRange (BitConverter.GetBytes (Convert.ToUInt32 (Me.PayloadBytes.Length)))
	packetBytes.AddRange (BitConverter.GetBytes (Me.TransactionID))

	' Copy in the rest of the data
	packetBytes.AddRange (_ReservedBytes)
          packetBytes.AddRange(Me.PayloadBytes)
	packetBytes.AddRange (Checksum.CalculateBlockCRC32(packetBytes.ToArray))

	Return packetBytes.ToArray
End Function
End Class
