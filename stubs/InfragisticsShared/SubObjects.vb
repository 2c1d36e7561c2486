' Stand-in for Infragistics.Shared: sub-object plumbing (disposable objects, sub-objects with change
' notification, their collections and enumerators, keyed lookup).
Namespace Infragistics.Shared

    Public Delegate Sub SubObjectPropChangeEventHandler(propChange As PropChangeInfo)

    ' One link of a change notification: which object changed which property, and the change that
    ' caused it (Trigger), so a listener can walk the chain back to the origin.
    Public Class PropChangeInfo
        Private ReadOnly _source As Object, _propId As Object, _trigger As PropChangeInfo

        Public Sub New(source As Object, propId As Object, trigger As PropChangeInfo)
            _source = source : _propId = propId : _trigger = trigger
        End Sub

        Public ReadOnly Property Source As Object
            Get
                Return _source
            End Get
        End Property

        Public ReadOnly Property PropId As Object
            Get
                Return _propId
            End Get
        End Property

        Public ReadOnly Property Trigger As PropChangeInfo
            Get
                Return _trigger
            End Get
        End Property

        ' The first link of the chain (this one, then its triggers) whose PropId equals propId.
        Public Function FindPropId(propId As Object) As PropChangeInfo
            Dim info As PropChangeInfo = Me
            While info IsNot Nothing
                If Object.Equals(info._propId, propId) Then Return info
                info = info._trigger
            End While
            Return Nothing
        End Function
    End Class

    Public Class PropertyChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _changeInfo As PropChangeInfo

        Public Sub New(changeInfo As PropChangeInfo)
            _changeInfo = changeInfo
        End Sub

        Public ReadOnly Property ChangeInfo As PropChangeInfo
            Get
                Return _changeInfo
            End Get
        End Property
    End Class

    Public Interface ISelectableItem
    End Interface

    Public Interface IKeyedSubObject
        Property Key As String
        Sub OnAddedToCollection(primaryCollection As KeyedSubObjectsCollectionBase)
        Sub OnRemovedFromCollection(primaryCollection As KeyedSubObjectsCollectionBase)
    End Interface

    Public Interface IKeyedSubObjectEx
        ReadOnly Property KeyLowercaseInterned As String
    End Interface

    <Serializable>
    Public MustInherit Class DisposableObject
        Implements IDisposable
        Private _disposed As Boolean

        Public ReadOnly Property Disposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            Me.OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()
        End Sub

        ' True when both assemblies are signed with the same public key.
        Public Shared Function HasSamePublicKey(type As Type) As Boolean
            Dim mine As Byte() = GetType(DisposableObject).Assembly.GetName().GetPublicKey()
            Dim theirs As Byte() = type.Assembly.GetName().GetPublicKey()
            If mine Is Nothing OrElse theirs Is Nothing OrElse mine.Length = 0 OrElse mine.Length <> theirs.Length Then Return False
            For i As Integer = 0 To mine.Length - 1
                If mine(i) <> theirs(i) Then Return False
            Next
            Return True
        End Function

        ' Deep copy through a binary serialization round trip; binder resolves the types on the way back.
        Public Shared Function CloneSerializableObject(obj As Object, binder As SerializationBinder) As Object
            Using stream As New System.IO.MemoryStream()
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                formatter.Serialize(stream, obj)
                stream.Position = 0
                formatter.Binder = binder
                Return formatter.Deserialize(stream)
            End Using
        End Function
    End Class

    ' Enumerates a collection through its IEnumerable implementation; derived classes add a typed Current.
    Public MustInherit Class DisposableObjectEnumeratorBase
        Implements IEnumerator
        Private ReadOnly _collection As IEnumerable
        Private _inner As IEnumerator

        Protected Sub New(collection As IEnumerable)
            _collection = collection
        End Sub

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                If _inner Is Nothing Then Throw New InvalidOperationException()
                Return _inner.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If _inner Is Nothing Then _inner = _collection.GetEnumerator()
            Return _inner.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _inner = Nothing
        End Sub
    End Class

    ' An object that tells its listeners (SubObjectPropChanged) when one of its properties changes.
    <Serializable>
    Public MustInherit Class SubObjectBase
        Inherits DisposableObject
        Protected tagValue As Object
        <NonSerialized> Private _handler As SubObjectPropChangeEventHandler

        <NonSerialized> Public Event SubObjectPropChanged As SubObjectPropChangeEventHandler

        Public Property Tag As Object
            Get
                Return tagValue
            End Get
            Set(value As Object)
                tagValue = value
            End Set
        End Property

        Public Function ShouldSerializeTag() As Boolean
            Return tagValue IsNot Nothing
        End Function

        Public Sub ResetTag()
            tagValue = Nothing
        End Sub

        Protected Sub SerializeTag(info As SerializationInfo)
            If Serialization.Utils.IsSafelySerializable(tagValue) Then info.AddValue("Tag", tagValue)
        End Sub

        Protected Sub DeserializeTag(entry As SerializationEntry)
            tagValue = entry.Value
        End Sub

        ' One delegate, so the same instance can be passed to both AddHandler and RemoveHandler
        ' on the sub-objects this object listens to.
        Protected ReadOnly Property SubObjectPropChangeHandler As SubObjectPropChangeEventHandler
            Get
                If _handler Is Nothing Then _handler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                Return _handler
            End Get
        End Property

        ' Called when a sub-object this object listens to reports a change.
        Protected Overridable Sub OnSubObjectPropChanged(propChange As PropChangeInfo)
        End Sub

        Public Sub NotifyPropChange(propId As Object)
            Me.NotifyPropChange(propId, Nothing)
        End Sub

        Public Sub NotifyPropChange(propId As Object, trigger As PropChangeInfo)
            RaiseEvent SubObjectPropChanged(New PropChangeInfo(Me, propId, trigger))
        End Sub
    End Class

    ' A sub-object with a Key by which a keyed collection finds it.
    <Serializable>
    Public MustInherit Class KeyedSubObjectBase
        Inherits SubObjectBase
        Implements IKeyedSubObject, IKeyedSubObjectEx
        Private _key As String = String.Empty
        <NonSerialized> Private _primaryCollection As KeyedSubObjectsCollectionBase

        Protected Sub New()
        End Sub

        Protected Sub New(key As String)
            _key = If(key, String.Empty)
        End Sub

        Public Overridable Property Key As String Implements IKeyedSubObject.Key
            Get
                Return _key
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                Dim owner As KeyedSubObjectsCollectionBase = _primaryCollection
                If owner IsNot Nothing AndAlso Not owner.AllowDuplicateKeys AndAlso value.Length > 0 Then
                    Dim i As Integer = owner.IndexOf(value)
                    If i >= 0 AndAlso owner.GetItem(i) IsNot Me Then Throw New ArgumentException("Key already exists: " & value)
                End If
                _key = value
            End Set
        End Property

        Public Overridable Function ShouldSerializeKey() As Boolean
            Return Me.Key.Length > 0
        End Function

        Public Overridable Sub ResetKey()
            Me.Key = String.Empty
        End Sub

        Private ReadOnly Property KeyLowercaseInterned As String Implements IKeyedSubObjectEx.KeyLowercaseInterned
            Get
                Return If(Me.Key Is Nothing, Nothing, String.Intern(Me.Key.ToLowerInvariant()))
            End Get
        End Property

        Protected Overridable Sub OnAddedToCollection(primaryCollection As KeyedSubObjectsCollectionBase) Implements IKeyedSubObject.OnAddedToCollection
            If _primaryCollection Is Nothing Then _primaryCollection = primaryCollection
        End Sub

        Protected Overridable Sub OnRemovedFromCollection(primaryCollection As KeyedSubObjectsCollectionBase) Implements IKeyedSubObject.OnRemovedFromCollection
            If _primaryCollection Is primaryCollection Then _primaryCollection = Nothing
        End Sub
    End Class

    ' A list of sub-objects. Derived classes add typed indexers and decide what outsiders may change.
    <Serializable>
    Public MustInherit Class SubObjectsCollectionBase
        Inherits SubObjectBase
        Implements IEnumerable
        Private _list As ArrayList

        ' Created on first use so InitialCapacity may depend on state a derived constructor sets.
        Protected ReadOnly Property List As ArrayList
            Get
                If _list Is Nothing Then _list = New ArrayList(Math.Max(0, Me.InitialCapacity))
                Return _list
            End Get
        End Property

        Protected MustOverride ReadOnly Property InitialCapacity As Integer
        Public MustOverride ReadOnly Property IsReadOnly As Boolean

        Public Overridable ReadOnly Property Count As Integer
            Get
                Return Me.List.Count
            End Get
        End Property

        Public Overridable Function GetItem(index As Integer) As Object
            Return Me.List(index)
        End Function

        Public Overridable Property All As Object()
            Get
                Return Me.List.ToArray()
            End Get
            Set(value As Object())
                If Me.IsReadOnly Then Throw New NotSupportedException()
                For Each item As Object In Me.List.ToArray()
                    Me.ItemRemoved(item)
                Next
                Me.List.Clear()
                For Each item As Object In value
                    Me.ItemAdding(item)
                    Me.List.Add(item)
                    Me.ItemAdded(item)
                Next
            End Set
        End Property

        Public Function Contains(item As Object) As Boolean
            Return Me.List.Contains(item)
        End Function

        Public Function IndexOf(item As Object) As Integer
            Return Me.List.IndexOf(item)
        End Function

        Public Sub CopyTo(array As Array, index As Integer)
            Me.All.CopyTo(array, index)
        End Sub

        Protected Function InternalAdd(item As Object) As Integer
            Me.ItemAdding(item)
            Dim index As Integer = Me.List.Add(item)
            Me.ItemAdded(item)
            Return index
        End Function

        Protected Sub InternalInsert(index As Integer, item As Object)
            Me.ItemAdding(item)
            Me.List.Insert(index, item)
            Me.ItemAdded(item)
        End Sub

        Protected Sub InternalRemove(index As Integer)
            Dim item As Object = Me.List(index)
            Me.List.RemoveAt(index)
            Me.ItemRemoved(item)
        End Sub

        Protected Sub InternalRemove(item As Object)
            Dim index As Integer = Me.List.IndexOf(item)
            If index >= 0 Then Me.InternalRemove(index)
        End Sub

        Protected Sub InternalClear()
            Dim items As Object() = Me.List.ToArray()
            Me.List.Clear()
            For Each item As Object In items
                Me.ItemRemoved(item)
            Next
        End Sub

        ' Hooks for the keyed collection.
        Friend Overridable Sub ItemAdding(item As Object)
        End Sub

        Friend Overridable Sub ItemAdded(item As Object)
        End Sub

        Friend Overridable Sub ItemRemoved(item As Object)
        End Sub

        ' Walks Count and GetItem, so derived collections that build items on access are honoured.
        Private Iterator Function GetEnumeratorCore() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim i As Integer = 0
            While i < Me.Count
                Yield Me.GetItem(i)
                i += 1
            End While
        End Function
    End Class

    ' A collection whose items (IKeyedSubObject) can also be found by key; keys compare case-insensitively.
    <Serializable>
    Public MustInherit Class KeyedSubObjectsCollectionBase
        Inherits SubObjectsCollectionBase

        Public Overridable ReadOnly Property AllowDuplicateKeys As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Overloads Function IndexOf(key As String) As Integer
            If String.IsNullOrEmpty(key) Then Return -1
            For i As Integer = 0 To Me.List.Count - 1
                Dim item As IKeyedSubObject = TryCast(Me.List(i), IKeyedSubObject)
                If item IsNot Nothing AndAlso String.Equals(item.Key, key, StringComparison.InvariantCultureIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function Exists(key As String) As Boolean
            Return Me.IndexOf(key) >= 0
        End Function

        Protected Overridable Overloads Function GetItem(key As String) As IKeyedSubObject
            Dim index As Integer = Me.IndexOf(key)
            If index < 0 Then Throw New ArgumentException("Key not found: " & key, "key")
            Return TryCast(Me.GetItem(index), IKeyedSubObject)
        End Function

        Friend Overrides Sub ItemAdding(item As Object)
            Dim keyed As IKeyedSubObject = TryCast(item, IKeyedSubObject)
            If keyed IsNot Nothing AndAlso Not Me.AllowDuplicateKeys AndAlso Me.Exists(keyed.Key) Then
                Throw New ArgumentException("Key already exists: " & keyed.Key)
            End If
        End Sub

        Friend Overrides Sub ItemAdded(item As Object)
            Dim keyed As IKeyedSubObject = TryCast(item, IKeyedSubObject)
            If keyed IsNot Nothing Then keyed.OnAddedToCollection(Me)
        End Sub

        Friend Overrides Sub ItemRemoved(item As Object)
            Dim keyed As IKeyedSubObject = TryCast(item, IKeyedSubObject)
            If keyed IsNot Nothing Then keyed.OnRemovedFromCollection(Me)
        End Sub
    End Class

End Namespace
