' Declares an abstract class that adds no members to cWICActivitySpecificActionable; subclasses
' supply all behaviour.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities.Workflow
Imports TALMEBEX.LoginController.BusinessEntities

Public MustInherit Class cDocumentActivityActionable_DM
    Inherits cWICActivitySpecificActionable


End Class
