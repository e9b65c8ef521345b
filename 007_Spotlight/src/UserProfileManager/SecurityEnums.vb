' Defines the parts of a token that can be asked for, numbered from 1, and a set of function
' access rights. Each right is a distinct power of two from 2 up to 8388608, so rights combine
' into one Integer bitmask: viewing plus creating a component is 4 Or 8 = 12, and a single right
' is tested with And. No right uses the value 1.
Namespace UserProfileManager

    Public Enum TokenPart
        UserCLID = 1
        DisplayName = 2
        ParentCLID = 3
    End Enum

    Public Enum FunctionAccessRights As Integer
        Can_Maintain_Security_Component = 2
        Comp_Can_View_Component = 4
        Comp_Can_Create_Component = 8
        Comp_Can_Delete_Component = 16
        Comp_Can_Maintain_Comp_Functions = 32
        Comp_Can_Use_Editor = 64
        Group_Can_View_Group = 128
        Groups_Can_Maintain_Group = 256
        Groups_Can_Maintain_Group_Rights = 512
        Groups_Can_Get_Rights = 1024
        Group_Get_User_List = 2048
        User_Can_Get_List_of_Groups = 4096
        User_Can_Add_User_To_Group = 8192
        User_Can_Remove_User_From_Group = 16384
        User_Can_Maintain_User = 32768
        User_Can_Query_Rights = 65536
        Serv_Can_Get_Userdetail = 131072
        Serv_Get_User_Groups = 262144
        User_Can_Change_ParentCLID = 524288
        User_Can_Get_UserGroupCLID = 1048576
        User_Can_Get_Parent_RemCLID = 2097152
        User_Can_Create_Update_User_Group = 4194304
        Comp_Can_Update_Component = 8388608

    End Enum
End Namespace
