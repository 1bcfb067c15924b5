Partial Class controles_general_bocadillo
    Inherits System.Web.UI.UserControl


End Class
