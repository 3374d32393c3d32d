Friend Enum AnimationDirection
    OnScreen
    OffScreen
End Enum
