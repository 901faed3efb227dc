' Whether favorite selection offers groups only, or groups with their favorites.
Namespace Utils
Public Enum FavoriteSelectionMode
    FavoriteGroupsOnly = 0
    FavoriteGroupsAndFavorites = 1
End Enum
End Namespace
