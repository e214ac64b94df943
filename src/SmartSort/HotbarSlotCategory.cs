/*
 * Item kinds a hotbar slot can be reserved for, with explicit numeric values starting from None at
 * zero.
 */
namespace SmartSort
{
    /// <summary>Категория, закреплённая за слотом хотбара для авто-сортировки.</summary>
    public enum HotbarSlotCategory
    {
        /// <summary>Не управляется сортировкой</summary>
        None = 0,
        Sword = 1,
        Bow = 2,
        Pickaxe = 3,
        Axe = 4,
        Food = 5,
        Shield = 6,
        Shovel = 7
    }
}
