' TEMPORARY placeholders, owned by the lists helper; delete each line when the real class exists.
Public Class screen_perslist : Inherits Form : End Class
Public Class screen_famslist : Inherits Form : End Class
Public Class screen_details : Inherits Form : End Class
Public Class screen_filter : Inherits Form : End Class
