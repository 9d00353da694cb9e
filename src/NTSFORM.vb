''' <summary>
''' Empty form type that inherits the DevExpress XtraForm and adds nothing.
''' </summary>
Public Class NTSFORM
    Inherits DevExpress.XtraEditors.XtraForm


End Class
