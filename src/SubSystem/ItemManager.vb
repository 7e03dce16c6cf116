Namespace SubSystem
    Public Class ItemManager
        Public Enum ItemFile
            Item
            Item2
            Item3
            Item4
            Item5
            Item6
            Item7
        End Enum
        ''' <summary>
        ''' Table parsed from Item.csv; GetElement reads it for every ID outside 50000000 to
        ''' 64999999.
        ''' </summary>
        Public m_CsvItemFile As CsvItemFile
        ''' <summary>
        ''' Table parsed from Item7.csv; GetElement reads it only for IDs inside that range.
        ''' </summary>
        Public m_CsvItemFile7 As CsvItemFile
        ''' <summary>
        ''' Returns Nothing unless both Item.csv and Item7.csv load and v equals &amp;HFBEE.
        ''' </summary>
        Public Shared Function Create(ByVal v As Integer) As ItemManager
            Dim m As ItemManager = Nothing
            Dim data As Byte() = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "Item.csv")
            Dim data7 As Byte() = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "Item7.csv")
            ' Both archives are read before the test, so a failed load and a wrong v both end in
            ' Nothing and the caller cannot tell which.
            If (data IsNot Nothing AndAlso data7 IsNot Nothing AndAlso v = &HFBEE) Then
                m = New ItemManager
                m.m_CsvItemFile = CsvItemFile.Create(data)
                m.m_CsvItemFile7 = CsvItemFile.Create(data7)
            End If
            Return m
        End Function
        Public Function GetElement(ByVal ItemID As Integer) As CsvItem
            ' IDs 50000000 to 64999999 inclusive come from Item7.csv, and all others from
            ' Item.csv.
            If (ItemID >= 50000000 AndAlso ItemID <= 64999999) Then
                ' For example 50000000 and 64999999 resolve here, while 49999999 and 65000000 fall
                ' through to Item.csv.
                Return m_CsvItemFile7.GetElement(ItemID)
            Else
                Return m_CsvItemFile.GetElement(ItemID)
            End If
        End Function
    End Class
End Namespace
