' Base for data classes that signal property changes: subclasses call RaisePropertyChanged with a
' name; empty conventionally means all properties.
Imports System.ComponentModel

Public MustInherit Class clsDataContainerBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(Optional ByVal strPropertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub

End Class
