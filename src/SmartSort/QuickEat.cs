/*
 * Eats the best food on the hotbar with one key press, then switches back to the slot that was
 * held before. OnUpdate works as a small per-frame state machine. On the key press it scores the
 * hotbar foods and switches to the winner. It waits for the Equip animation to end, then calls
 * Use. It then waits for the game's FinishEating, whose postfix restores the old slot. Static
 * fields carry this pending state between frames. A slot change, a missing instance, the setting
 * being turned off, or a timeout clears it.
 */
using System;
using System.Collections.Generic;
using HarmonyLib;
using UnityEngine;

namespace SmartSort
{
    [HarmonyPatch]
    internal static class QuickEat
    {
        /// <summary>
        /// Seconds to wait for FinishEating after Use. Past this the state is dropped and the slot
        /// is not switched back.
        /// </summary>
        private const float MaxEatDuration = 3.5f;
        /// <summary>
        /// Bound once through reflection to the non-public IsAnimationPlaying method, so the
        /// per-frame check costs only a delegate call.
        /// </summary>
        private static readonly Func<UseInventory, string, bool> IsAnimPlaying =
            (Func<UseInventory, string, bool>)Delegate.CreateDelegate(
                typeof(Func<UseInventory, string, bool>),
                AccessTools.Method(typeof(UseInventory), "IsAnimationPlaying"));

        /// <summary>
        /// -1 means no slot is recorded.
        /// </summary>
        private static int _returnSlot = -1;
        private static int _foodSlot = -1;
        /// <summary>
        /// _pendingUse means the food slot was selected and Use waits for Equip to finish.
        /// _waitingForFinish means Use was called and FinishEating is awaited. The code never sets
        /// both at once.
        /// </summary>
        private static bool _pendingUse;
        private static bool _waitingForFinish;
        /// <summary>
        /// Unscaled time keeps both timeouts independent of the game's time scale.
        /// </summary>
        private static float _startedAt;

        public static void OnUpdate()
        {
            Hotbar hotbar = Hotbar.Instance;
            UseInventory useInventory = UseInventory.Instance;

            // While a sequence is running, the key is not read and only the sequence advances.
            if (_pendingUse || _waitingForFinish)
            {
                if (hotbar == null || useInventory == null || !Plugin.QuickEatEnabled.Value)
                {
                    ClearState();
                    return;
                }
                // If the active slot is no longer the food slot, for example because the player
                // scrolled, the sequence is abandoned without switching back.
                if (HotbarAccess.GetActive(hotbar) != _foodSlot)
                {
                    ClearState();
                    return;
                }
                if (_pendingUse)
                {
                    // Use is held back until Equip stops playing. The timer restarts here, so
                    // MaxEatDuration counts from Use, not from the slot switch.
                    if (!IsAnimPlaying(useInventory, "Equip"))
                    {
                        _pendingUse = false;
                        _waitingForFinish = true;
                        _startedAt = Time.unscaledTime;
                        useInventory.Use();
                    }
                    else if (Time.unscaledTime - _startedAt > 1.0f)
                    {
                        // An Equip animation still playing more than one second after the switch
                        // abandons the attempt.
                        ClearState();
                    }
                }
                else if (Time.unscaledTime - _startedAt > MaxEatDuration)
                {
                    // No FinishEating within MaxEatDuration after Use ends the wait. The food slot
                    // stays selected.
                    ClearState();
                }
                return;
            }

            if (Plugin.QuickEatEnabled == null || !Plugin.QuickEatEnabled.Value)
            {
                return;
            }
            if (Plugin.QuickEatKey == null || Plugin.QuickEatKey.Value == KeyCode.None || !Input.GetKeyDown(Plugin.QuickEatKey.Value))
            {
                return;
            }
            if (UiHelpers.Typing() || SettingsMenu.IsOpen || UiHelpers.InventoryOpen())
            {
                return;
            }

            PlayerStatus status = PlayerStatus.Instance;
            if (hotbar == null || useInventory == null || status == null || status.IsPlayerDead())
            {
                return;
            }
            // Being within 0.5 of both maxima counts as full. For example, hp 99.6 of 100 with
            // hunger 100 of 100 shows the toast and eats nothing.
            if (status.hp >= status.maxHp - 0.5f && status.hunger >= status.maxHunger - 0.5f)
            {
                Toast.Show("Health & hunger are full", 1.6f);
                return;
            }

            int foodSlot = FindBestHotbarFoodSlot(hotbar, status);
            if (foodSlot < 0)
            {
                Toast.Show("No food on hotbar", 1.6f);
                return;
            }

            // The current slot is recorded before switching, so FinishEatingPostfix can return to
            // it.
            _returnSlot = HotbarAccess.GetActive(hotbar);
            _foodSlot = foodSlot;
            _startedAt = Time.unscaledTime;
            // Food already in hand skips the equip wait and is used at once. The postfix then sees
            // matching slots and does not switch.
            if (_returnSlot == _foodSlot)
            {
                _pendingUse = false;
                _waitingForFinish = true;
                useInventory.Use();
                return;
            }
            _pendingUse = true;
            _waitingForFinish = false;
            // Selecting the slot starts the equip. The following frames take the pending branch
            // above.
            HotbarAccess.SetActive(hotbar, _foodSlot);
        }

        /// <summary>
        /// Pick the best food in the hotbar to use right now.
        /// Prioritizes health when below 45% hp; hunger boost counted only up to need.
        /// </summary>
        private static int FindBestHotbarFoodSlot(Hotbar hotbar, PlayerStatus status)
        {
            // Returns an index into the hotbar cells, or -1 when no cell holds food.
            InventoryCell[] cells = HotbarAccess.Cells(hotbar);
            if (cells == null || cells.Length == 0)
            {
                return -1;
            }

            // Clamping the maxima to at least 1 keeps the ratio divisions below from dividing by
            // zero.
            float maxHp = Mathf.Max(1f, status.maxHp);
            float maxHunger = Mathf.Max(1f, status.maxHunger);
            float missingHp = Mathf.Max(0f, maxHp - status.hp);
            float missingHunger = Mathf.Max(0f, maxHunger - status.hunger);
            float hpMissingRatio = Mathf.Clamp01(missingHp / maxHp);
            float hungerMissingRatio = Mathf.Clamp01(missingHunger / maxHunger);
            // Example: 40 hp of 100 gives 0.40, which is below 0.45, so emergency scoring applies.
            bool emergencyHp = (status.hp / maxHp) < 0.45f;

            // The rank map is only used to break near-ties between scores.
            Dictionary<string, int> foodRanks = Plugin.ParseFoodPriorityMap();

            int bestSlot = -1;
            InventoryItem best = null;
            float bestScore = float.NegativeInfinity;
            for (int i = 0; i < cells.Length; i++)
            {
                InventoryCell cell = cells[i];
                InventoryItem item = cell != null ? cell.currentItem : null;
                if (item == null || item.amount <= 0)
                {
                    continue;
                }
                // An item qualifies when either its type or its tag is Eat.
                if (item.type != InventoryItem.ItemType.Food && item.tag != InventoryItem.ItemTag.Food)
                {
                    continue;
                }
                float score = ScoreFood(item, missingHp, missingHunger, hpMissingRatio, hungerMissingRatio, emergencyHp);

                // Scores within 0.5 of each other count as a tie, decided by CompareFoodWithRanks,
                // where negative prefers the candidate. Example: best 10, candidate 10.3 is a tie
                // settled by rank, while 10.6 wins outright. Otherwise the earlier slot keeps its
                // place.
                if (best == null || score > bestScore + 0.5f ||
                    (Mathf.Abs(score - bestScore) <= 0.5f && Plugin.CompareFoodWithRanks(item, best, foodRanks) < 0))
                {
                    best = item;
                    bestSlot = i;
                    bestScore = score;
                }
            }
            return bestSlot;
        }

        /// <summary>Higher = better. <paramref name="missingHp"/>/<paramref name="missingHunger"/> cap the benefit at the player's actual need.</summary>
        private static float ScoreFood(InventoryItem item, float missingHp, float missingHunger, float hpMissingRatio, float hungerMissingRatio, bool emergency)
        {
            // Negative heal or hunger values count as zero benefit.
            float healAmount = Mathf.Max(0f, item.heal);
            float hungerAmount = Mathf.Max(0f, item.hunger);

            // Effective (capped) benefit - eating food that can't be fully used wastes it.
            float usefulHeal = Mathf.Min(healAmount, missingHp);
            float usefulHunger = Mathf.Min(hungerAmount, missingHunger);

            // Overshoot wasted on stats that are already full - lightly penalised so a food
            // that fits exactly wins over a much bigger generic one.
            float overshoot = Mathf.Max(0f, healAmount - missingHp) + Mathf.Max(0f, hungerAmount - missingHunger);

            // Example in emergency with 60 hp missing and 10 hunger missing: food with heal 30 and
            // hunger 20 gives 30*3 + 10*0.5 - 10*0.05 = 94.5.
            if (emergency)
            {
                // Below 45% hp: healing dominates completely.
                return usefulHeal * 3.0f + usefulHunger * 0.5f - overshoot * 0.05f;
            }

            // Normal mode: scale benefit by how much each stat needs topping up.
            // +1 baseline so even when hp is fine, useful food for hunger still wins.
            float hpWeight = 1f + hpMissingRatio * 2f;
            // Example: 50 of 100 hp missing and 20 of 100 hunger missing give weights 2 and 1.4.
            // Food with heal 30 and hunger 30 scores 30*2 + 20*1.4 - 10*0.35 = 84.5.
            float hungerWeight = 1f + hungerMissingRatio * 2f;
            return usefulHeal * hpWeight + usefulHunger * hungerWeight - overshoot * 0.35f;
        }

        /// <summary>
        /// _startedAt is left as is because every new sequence writes it.
        /// </summary>
        private static void ClearState()
        {
            _returnSlot = -1;
            _foodSlot = -1;
            _pendingUse = false;
            _waitingForFinish = false;
        }

        /// <summary>
        /// Runs after every FinishEating, but acts only while this feature's sequence is waiting
        /// for it.
        /// </summary>
        [HarmonyPatch(typeof(UseInventory), "FinishEating")]
        [HarmonyPostfix]
        private static void FinishEatingPostfix()
        {
            if (!_waitingForFinish)
            {
                return;
            }
            int returnSlot = _returnSlot;
            int foodSlot = _foodSlot;
            // The local copies keep the slots after the shared state is reset. The reset also
            // leaves the next OnUpdate with no sequence to track.
            ClearState();

            Hotbar hotbar = Hotbar.Instance;
            if (hotbar == null || returnSlot < 0 || returnSlot == foodSlot)
            {
                return;
            }
            InventoryCell[] cells = HotbarAccess.Cells(hotbar);
            // Switches back only if the return index fits the hotbar and the food slot is still
            // active.
            if (cells != null && returnSlot < cells.Length && HotbarAccess.GetActive(hotbar) == foodSlot)
            {
                HotbarAccess.SetActive(hotbar, returnSlot);
            }
        }
    }
}
