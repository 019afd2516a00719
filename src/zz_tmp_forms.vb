' TEMPORARY placeholders, owned by the forms helper; delete each line when the real class exists.
Public Class screen_opts_conv : Inherits Form : End Class
Public Class dupl2 : Inherits Form : End Class
Public Class Dataset1 : Inherits DataSet : End Class
Public Class Dataset3 : Inherits DataSet : End Class
Public Class dataset2 : Inherits DataSet : End Class
Public Class FrmAbout : Inherits Form : End Class
