Partial Class NTSFORM
    Inherits DevExpress.XtraEditors.XtraForm

End Class
