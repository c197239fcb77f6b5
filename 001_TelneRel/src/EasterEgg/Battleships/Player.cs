using System;
using System.Collections.Generic;
using System.Linq;

namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// One side of the match: its fleet (each ship made for it by Ship.CreateShip) and the cells it
    /// has fired at.
    /// </summary>
    abstract class Player
    {
        protected List<Cell> previousGuesses = new List<Cell>();
        internal readonly List<Ship> ships = new List<Ship>();

        public string Name { get; protected set; }

        public IList<Cell> PreviousGuesses
        {
            get { return previousGuesses; }
        }

        public abstract Cell Shot(Random rnd);

        /// <summary>
        /// A shot at this player's fleet: the ship it strikes comes back in ship (null on a miss),
        /// and the answer says whether that ship is now sunk.
        /// </summary>
        public ShipShot CheckForHit(Cell cell, out Ship ship)
        {
            ship = ships.FirstOrDefault(s => s.Occupies(cell));
            if (ship == null) return ShipShot.Missed;
            ship.Hit(cell);
            return ship.IsSunk() ? ShipShot.Sunk : ShipShot.Hit;
        }

        /// <summary>Whether every ship of the fleet is sunk.</summary>
        public bool Dead()
        {
            return ships.All(s => s.IsSunk());
        }

        public ShipState GetShipStatus(Cell cell)
        {
            Ship ship = ships.FirstOrDefault(s => s.Occupies(cell));
            if (ship == null) return ShipState.None;
            return ship.IsHit(cell) ? ShipState.Hit : ShipState.Exist;
        }

        /// <summary>How many ships of the kind listed under key in Helpers.Ships are still afloat.</summary>
        public int AvailableShips(int key)
        {
            return ships.Count(s => s.Key == key && !s.IsSunk());
        }
    }
}
