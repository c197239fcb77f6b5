using System.Collections.Generic;


namespace TelneRel.EasterEgg.Blackjack
{
    /// <summary>
    /// Holds a player's hands and cash. A round starts with one hand, splits add more, and cash
    /// starts at 100.
    /// </summary>
    class Player : IPlayer
    {
        List<Hand> hands = new List<Hand>();
        public List<Hand> Hands
        { get { return hands; } }

        public int Cash { get; set; }

        public bool AllBusted
        {
            get
            {
                foreach (Hand hand in hands)
                    if (!hand.Busted) return false;
                return true;
            }
        }

        public bool AllStand
        {
            get
            {
                foreach (Hand hand in hands)
                    if (!hand.Stand)
                        return false;
                return true;
            }
        }

        /// <summary>
        /// A turn ends once every hand is standing, busted or a blackjack. Like AllBusted and
        /// AllStand, it returns true when there are no hands.
        /// </summary>
        public bool EndTurn
        {
            get
            {
                foreach (Hand hand in hands)
                    if (!hand.Stand & !hand.Busted & !hand.IsBlackJack()) return false;
                return true;
            }
        }

        public Player()
        {
            hands = new List<Hand>();
            Cash = 100;
        }

        /// <summary>
        /// Split
        /// </summary>
        /// <returns> A List of the splited hand or Null </returns>
        public List<Hand> AddHand()
        {
            List<Hand> newHands = null;
            // Only the first hand that is splittable and affordable is split. The loop stops after
            // one split.
            for (int i = 0; i < hands.Count; i++)
            {
                Hand hand = hands[i];
                if (!hand.IsSplittable) continue;
                // A split needs cash of at least twice the pot. With a pot of 10, cash of 19 is
                // skipped and cash of 20 is allowed, and only 10 is then taken.
                if (hand.Pot * 2 > Cash) continue; // New hand need to have the same bet 
                // The pot is read before SplitHand runs, so the charge uses the bet the hand had
                // before the split.
                int backup = hand.Pot;

                newHands = hand.SplitHand();
                if (newHands == null || newHands.Count != 2) continue;
                
                // Change the hand by the two new hands
                hands.RemoveAt(i);
                // Inserting the second hand first and then the first at the same index leaves
                // newHands[0] at i and newHands[1] at i+1.
                hands.Insert(i, newHands[1]);
                hands.Insert(i, newHands[0]);
                Cash -= backup;
                break;
            }
            return(newHands);
        }

        /// <summary>
        /// Draw 
        /// </summary>
        /// <param name="dealtCard"> A card comming of the dealers deck </param>
        /// <returns> The score of the currenthand </returns>
        public int HitMe(Card dealtCard)
        { return (HitMe(dealtCard, 0)); }

        /// <summary>
        /// hand is a zero-based index into Hands. An index out of range throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public int HitMe(Card dealtCard, int hand)
        {
            Hand currentHand = hands[hand];
            return (currentHand.HitMe(dealtCard));
        }

        public Hand ShowHand(int hand)
        { return(hands[hand]); }

        public Hand ShowHand()
        { return (ShowHand(0)); }

        public Card LastCard()
        { return(LastCard(0)); }

        public Card LastCard(int hand)
        {
            Hand currentHand = hands[hand];
            return (currentHand.LastCard());
        }

        public string ShoutHand()
        { return(ShoutHand(0)); }

        public string ShoutHand(int hand)
        {
            Hand currentHand = hands[hand];
            return (currentHand.ShoutHand());
        }

        public int GetScore()
        { return (GetScore(0)); }

        public int GetScore(int hand)
        {
            Hand currentHand = hands[hand];
            return (currentHand.GetScore());
        }

        public bool BlackJack()
        { return(BlackJack(0)); }

        /// <summary>
        /// Get if one hand has blackjack on two first cards
        /// </summary>
        /// <param name="hand"> Hand number (only one hand allowed until splits) </param>
        /// <returns> True if the hand has blackjack </returns>
        public bool BlackJack(int hand)
        {
            Hand currentHand = hands[hand];
            return (currentHand.IsBlackJack());
        }

        /// <summary>
        /// Clear all the cards of player and insert a new hand
        /// </summary>
        public void ThrowCards(int pot)
        {
            // Every round starts with exactly one new hand, and its bet is taken from cash at
            // once.
            hands.Clear();
            Hand tmpHand = new Hand(pot);
            hands.Add(tmpHand);
            tmpHand.ThrowCards();
            Cash -= pot;
        }
    }
}
