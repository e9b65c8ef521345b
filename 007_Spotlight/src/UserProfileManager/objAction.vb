' Defines the three action values: update, insert and delete.
Namespace UserProfileManager
   Public Enum objAction
      objAction_Update
      objAction_Insert
      objAction_Delete
   End Enum
End Namespace
