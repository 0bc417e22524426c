' Declares a class with no members, fields or behavior inside the Loader namespace.
Namespace Loader
Public Class main_loader

End Class
End Namespace
