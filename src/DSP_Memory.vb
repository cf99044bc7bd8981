''' <summary>
''' Memory image of a board: one 16-bit word per address (the Intel HEX reader keeps a byte per
''' address), held in blocks whose start and inclusive end the readers add in file order. Only the
''' written words are stored, so every 32-bit address fits. An address nothing wrote reads as erased
''' flash (&amp;HFFFF): that is what the callers send or write for the gaps between blocks.
''' </summary>
Public Class DSP_Memory
    Private Const ERASED_WORD As UInt16 = &HFFFF

    Private Words As New Dictionary(Of UInt32, UInt16)

    Public Start_Addresses As New List(Of UInt32)
    Public End_Addresses As New List(Of UInt32)

    ''' <summary>
    ''' Range of the program checksum, set before Calculate_CRC, which leaves its result in FlashCRC.
    ''' </summary>
    Public SW_start_address As UInt32
    Public SW_end_address As UInt32
    Public FlashCRC As UInt16

    Public Property Buffer(ByVal address As UInt32) As UInt16
        Get
            Dim word As UInt16
            If Words.TryGetValue(address, word) Then Return word
            Return ERASED_WORD
        End Get
        Set(ByVal value As UInt16)
            Words(address) = value
        End Set
    End Property

    ''' <summary>
    ''' Empties the blocks and the buffer.
    ''' </summary>
    Public Sub Clear_memory()
        Words.Clear()
        Start_Addresses.Clear()
        End_Addresses.Clear()
    End Sub

    ''' <summary>
    ''' MimeTiaProt's checksum over Buffer(SW_start_address..SW_end_address), each word high byte
    ''' first as the frames carry it.
    ''' </summary>
    Public Sub Calculate_CRC()
        Dim chksum As Integer = &HFFFF
        For address As UInt32 = SW_start_address To SW_end_address
            MimeTiaProt.calc_chksum(chksum, CType((Buffer(address) >> 8) And &HFF, Byte))
            MimeTiaProt.calc_chksum(chksum, CType(Buffer(address) And &HFF, Byte))
        Next
        FlashCRC = CType(chksum, UInt16)
    End Sub
End Class
