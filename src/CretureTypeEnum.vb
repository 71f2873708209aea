''' <summary>
''' Two enumerations: a horizontal direction valued 1 and 2, and creature kinds numbered from 0
''' upward in declaration order.
''' </summary>
Public Enum CreatueXDirection
    LeftDirection = 1
    RightDirection = 2
End Enum
Public Enum CretureTypeEnum
    CreatureType_Hero = 0
    CreatureType_Box
    CreatureType_Smoke
    CreatureType_Monkey
    CreatureType_StupidEnemy
    CreatureType_PresistantEnemy
    CreatureType_Info
    CreatureType_SpiderEnemy
    CreatureType_OnOffButton
    CreatureType_Gate
    CreatureType_Action
End Enum
