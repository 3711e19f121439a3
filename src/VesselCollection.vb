''' <summary>
''' Keeps vessels in an ordered list alongside a hashtable keyed by MMSI, so a vessel can be found
''' by position or by MMSI. Add, Remove, RemoveAt, Clear and the index setter each update both
''' stores.
''' </summary>
Public Class VesselCollection
    Inherits System.Collections.CollectionBase

    Private _MMSIHashtable As System.Collections.Hashtable

    Public Sub New()
        MyBase.New()
        _MMSIHashtable = New System.Collections.Hashtable
    End Sub

    Default Public Property Item(ByVal index As Integer) As Vessel
        Get
            Return CType(Me.List(index), Vessel)
        End Get
        Set(ByVal Value As Vessel)
            ' An MMSI that another slot holds would leave two vessels under one key.
            If Me.GetIndex(Value.MMSI) <> -1 And Me.GetIndex(Value.MMSI) <> index Then Throw New ArgumentException("MMSI " & Value.MMSI & " is already in the list")
            ' The replaced vessel's MMSI goes with it.
            Me.MMSIHashTable.Remove(Me.Item(index).MMSI)
            Me.List(index) = Value
            ' Removing first lets a vessel be stored again under its own MMSI without
            ' Hashtable.Add throwing on a duplicate key.
            Me.MMSIHashTable.Remove(Value.MMSI)
            Me.MMSIHashTable.Add(Value.MMSI, Value)
        End Set
    End Property
    Default Public ReadOnly Property Item(ByVal MMSI As String) As Vessel
        Get
            ' An MMSI that is Nothing or not in the table yields this fresh Vessel, not Nothing.
            Dim result As Vessel = New Vessel()

            If Not MMSI Is Nothing Then
                If Not Me.MMSIHashTable.Item(MMSI) Is Nothing Then
                    result = CType(Me.MMSIHashTable.Item(MMSI), Vessel)
                End If
            End If

            Return result
        End Get
    End Property


    Public ReadOnly Property MMSIHashTable() As System.Collections.Hashtable
        Get
            Return Me._MMSIHashtable
        End Get
    End Property

    ''' <summary>
    ''' Both stores are emptied, so no MMSI keys outlive their vessels.
    ''' </summary>
    Public Overloads Sub Clear()
        MyBase.Clear()
        Me.MMSIHashTable.Clear()
    End Sub

    Public Sub Add(ByVal newVessel As Vessel)
        ' Hashtable.Add throws on a duplicate or Nothing MMSI, before the list takes the vessel.
        Me.MMSIHashTable.Add(newVessel.MMSI, newVessel)
        Me.List.Add(newVessel)
    End Sub

    Public Sub Remove(ByVal remVessel As Vessel)
        Me.List.Remove(remVessel)
        Me.MMSIHashTable.Remove(remVessel.MMSI)
    End Sub

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        ' Going through Remove drops the hashtable entry as well as the list slot.
        Me.Remove(Me.Item(index))
    End Sub

    Public Function GetIndex(ByVal MMSI As String) As Integer
        Dim tempVessel As Vessel
        ' An unknown MMSI gives Nothing here, which IndexOf reports as -1.
        tempVessel = CType(Me.MMSIHashTable.Item(MMSI), Vessel)
        Return Me.List.IndexOf(tempVessel)
    End Function
End Class
