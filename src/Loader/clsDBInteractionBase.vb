Namespace Loader
''' <summary>
''' Base class of the data-access classes of the import tool (clsTmphost).
''' </summary>
Public MustInherit Class clsDBInteractionBase
End Class
End Namespace
