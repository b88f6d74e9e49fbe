''' <summary>
''' Base of the business classes. None of its members is read by the classes that inherit it.
''' </summary>
Public MustInherit Class bllBase
End Class
