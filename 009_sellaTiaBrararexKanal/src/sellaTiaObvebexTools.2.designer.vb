Partial Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

End Class
