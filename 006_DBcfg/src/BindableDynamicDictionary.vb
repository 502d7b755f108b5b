Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Dynamic
Namespace Global.ipa_api.sellenex.ipadbconnect.objects

''' <summary>
''' A class to provide bindable, strongly-typed access to a dictionary. This
''' is an alternative to typed datasets. This should bind to any UI control,
''' but keeps the data storage schema in a string-keyed dictionary instead
''' of class properties.
''' </summary>
Public NotInheritable Class BindableDynamicDictionary
    Inherits DynamicObject
    Implements INotifyPropertyChanged

    Private ReadOnly _values As Dictionary(Of String, Object)

    ''' <summary>
    ''' Create a new BindableDynamicDictionary
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._values = New Dictionary(Of String, Object)()
    End Sub

    ''' <summary>
    ''' Create a new BindableDynamicDictionary that contains the specified source values
    ''' </summary>
    ''' <param name="source">The source values to initialize with</param>
    Public Sub New(source As IDictionary(Of String, Object))
        MyBase.New()
        Me._values = New Dictionary(Of String, Object)(source)
    End Sub

    ''' <summary>
    ''' Get the value associated with the specified key
    ''' </summary>
    ''' <returns>The associated value</returns>
    ''' <param name="key">The key to find the value for</param>
    Default Public Property Item(key As String) As Object
        Get
            Return _values(key)
        End Get
        Set(value As Object)
            Me._values(key) = value
            OnPropertyChanged(key)
        End Set
    End Property


    Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
        Return _values.TryGetValue(binder.Name, result)
    End Function

    Public Overrides Function TrySetMember(binder As SetMemberBinder, value As Object) As Boolean
        _values(binder.Name) = value
        OnPropertyChanged(binder.Name)
        Return True
    End Function

    Public Overrides Function GetDynamicMemberNames() As IEnumerable(Of String)
        Return _values.Keys
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
