' Serializable garden data: a Garden holds base units, weather, sky and a LayoutList of placed
' furniture. Each Layout stores an item ID, looks, position, rotation, motion and storage
' position. Its FurnitureItem is left out of XML, so after loading, Garden.VerifyItem rebuilds it
' by calling MakeItem on every entry. LayoutList assigns instance IDs itself, counting up from
' 60001.
Namespace SubSystem
<Serializable()> _
Public Class Layout

    Public InstanceID As Int32
    Public ItemID As Int32
    Public Looks As Int32
    Public X As Short
    Public Y As Short
    Public Z As Short
    Public RX As Short
    Public RY As Short
    Public RZ As Short
    Public MotionID As Short
    Public Pos As EcoDresserver.Item.StoragePos

    ''' <summary>
    ''' Not written to XML; MakeItem rebuilds it from ItemID and Looks.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public FurnitureItem As Item

    ''' <summary>
    ''' Builds a single-count item with m_Atrib 1, or 2049 when the CSV row's spec ID is PARTNER,
    ''' and replaces any previous FurnitureItem.
    ''' </summary>
    Public Sub MakeItem()
        Dim Result As New Item
        Result.m_ItemID = Me.ItemID
        Result.m_Looks = Me.Looks
        Result.m_Atrib = 1
        Result.m_Count = 1
        FurnitureItem = Result

        Dim ItemElm = theApp.m_ItemManager.GetElement(ItemID)
        If ItemElm.m_SpecID = "PARTNER" Then
            FurnitureItem.m_Atrib = 2049
        End If
    End Sub
End Class
<Serializable()> _
Public Class LayoutList

    Inherits List(Of Layout)

    ''' <summary>
    ''' LocRot needs at least six entries, in the order X, Y, Z, RX, RY, RZ. Every new entry starts
    ''' with MotionID 111.
    ''' </summary>
    Public Function AddFurniture(ByVal FurnitureItem As Item, ByVal LocRot() As Short, ByVal IsRoom As Boolean) As Layout
        Dim NewFurniture As New Layout

        NewFurniture.FurnitureItem = FurnitureItem
        NewFurniture.ItemID = FurnitureItem.m_ItemID
        NewFurniture.Looks = FurnitureItem.m_Looks
        NewFurniture.X = LocRot(0)
        NewFurniture.Y = LocRot(1)
        NewFurniture.Z = LocRot(2)
        NewFurniture.RX = LocRot(3)
        NewFurniture.RY = LocRot(4)
        NewFurniture.RZ = LocRot(5)
        NewFurniture.MotionID = 111

        ' Takes the lowest free ID from 60001 upward. With 60001 and 60003 in use the new entry
        ' gets 60002; with 60001 and 60002 in use it gets 60003.
        Dim CurrentInstanceID As Int32 = 60001
        Dim FindDup As Boolean
        While True
            FindDup = False
            For Each f In Me
                If f.InstanceID = CurrentInstanceID Then
                    FindDup = True
                End If
            Next

            If Not FindDup Then
                NewFurniture.InstanceID = CurrentInstanceID
                Exit While
            End If
            CurrentInstanceID += 1
        End While

        If IsRoom Then
            NewFurniture.Pos = EcoDresserver.Item.StoragePos.SP_FG_RoomItem
        Else
            NewFurniture.Pos = EcoDresserver.Item.StoragePos.SP_FG_GardenItem
        End If

        Add(NewFurniture)

        Return NewFurniture
    End Function

    ''' <summary>
    ''' InstanceID has to be present, because GetFurniture returns Nothing when no entry matches.
    ''' </summary>
    Public Sub Move(ByVal InstanceID As Int32, ByVal LocRot() As Short)
        Dim Result As Layout = GetFurniture(InstanceID)
        Result.X = LocRot(0)
        Result.Y = LocRot(1)
        Result.Z = LocRot(2)
        Result.RX = LocRot(3)
        Result.RY = LocRot(4)
        Result.RZ = LocRot(5)
    End Sub

    Public Function RemoveFurniture(ByVal InstanceID As Int32) As Item
        For Each Furniture In Me
            If Furniture.InstanceID = InstanceID Then
                ' Returning right after Remove keeps the loop from going on over the changed list.
                ' A result of Nothing means no entry had that ID.
                Remove(Furniture)
                Return Furniture.FurnitureItem
            End If
        Next
        Return Nothing
    End Function

    Public Function GetFurniture(ByVal InstanceID As Int32) As Layout
        For Each Furniture In Me
            If Furniture.InstanceID = InstanceID Then
                Return Furniture
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the first entry in list order with that storage position.
    ''' </summary>
    Public Function GetFurniture(ByVal pos As EcoDresserver.Item.StoragePos) As Layout
        For Each Furniture In Me
            If Furniture.Pos = pos Then
                Return Furniture
            End If
        Next
        Return Nothing
    End Function

End Class
<Serializable()> _
Public Class Garden
    ''' <summary>
    ''' The upper bound is 8, so the array holds nine entries.
    ''' </summary>
    Public BaseUnit(8) As Int32
    Public Weather As Int32
    Public Sky As Int32
    Public FurnitureLayoutList As New LayoutList

    Public Sub VerifyItem()
        For i = 0 To FurnitureLayoutList.Count - 1
            FurnitureLayoutList(i).MakeItem()
        Next
    End Sub


End Class
End Namespace
