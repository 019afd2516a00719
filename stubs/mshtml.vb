' Stand-in for the outside type library mshtml (the browser's document object model). Only the
' two interface types that screen_dispdiv's fields name; nothing implements them here.
Namespace Global.mshtml

    Public Interface IHTMLDocument2
    End Interface

    Public Interface IHTMLElement
    End Interface

End Namespace
