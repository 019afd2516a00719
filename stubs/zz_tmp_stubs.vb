' TEMPORARY placeholders, owned by the stubs helper; delete when the real stubs exist.
Namespace AxSHDocVw
Public Class AxWebBrowser : Inherits Control : End Class
End Namespace
Namespace mshtml
Public Interface IHTMLDocument2 : End Interface
Public Interface IHTMLElement : End Interface
End Namespace
Namespace C1.Win.C1FlexGrid
Public Class C1FlexGrid : Inherits Control : End Class
End Namespace
