''' <summary>
''' A table of the reader's levels by index, as its capabilities give them, with the entry closest to
''' a wanted value.
''' </summary>
Public MustInherit Class ReaderLevelTable
    Protected ReadOnly mLevels As New SortedList(Of UInt16, Double)

    Public Sub Clear()
        mLevels.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mLevels.Count
        End Get
    End Property

    ''' <summary>The index of the level closest to Value, or 0 when the table is empty.</summary>
    Protected Function ClosestIndex(ByVal Value As Double) As UInt16
        Dim Best As UInt16 = 0
        Dim BestDiff As Double = Double.MaxValue
        For Each Entry In mLevels
            If Math.Abs(Entry.Value - Value) < BestDiff Then
                Best = Entry.Key
                BestDiff = Math.Abs(Entry.Value - Value)
            End If
        Next
        Return Best
    End Function

    ''' <summary>The level closest to Value, or Value itself when the table is empty.</summary>
    Protected Function ClosestLevel(ByVal Value As Double) As Double
        Return If(mLevels.Count = 0, Value, mLevels(ClosestIndex(Value)))
    End Function
End Class

''' <summary>The reader's transmit power levels in dBm; the reader gives them in hundredths of a dBm.</summary>
Public Class TransmitPowerTable
    Inherits ReaderLevelTable

    Public Sub Add(ByVal Index As UInt16, ByVal TransmitPowerValue As Int16)
        mLevels(Index) = TransmitPowerValue / 100.0
    End Sub

    Public Function GetTxPowerIndex(ByVal TxPower_dBm As Double) As UInt16
        Return ClosestIndex(TxPower_dBm)
    End Function

    Public Function FindClosestTxPower(ByVal TxPower_dBm As Double) As Double
        Return ClosestLevel(TxPower_dBm)
    End Function
End Class

''' <summary>The reader's receive sensitivity levels, as it gives them.</summary>
Public Class ReceiveSensitivityTable
    Inherits ReaderLevelTable

    Public Sub Add(ByVal Index As UInt16, ByVal ReceiveSensitivityValue As Int16)
        mLevels(Index) = ReceiveSensitivityValue
    End Sub

    Public Function GetRxSensitivityIndex(ByVal RxSensitivity_dBm As Int32) As UInt16
        Return ClosestIndex(RxSensitivity_dBm)
    End Function

    Public Function FindClosestRxSensitivity(ByVal RxSensitivity_dBm As Int32) As Int32
        Return CInt(ClosestLevel(RxSensitivity_dBm))
    End Function
End Class
