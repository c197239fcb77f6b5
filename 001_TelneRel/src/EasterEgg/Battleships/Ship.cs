using System.Collections.Generic;
using System.Linq;

namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// A ship of a player's fleet: as many cells long as its type's value, placed on the board once,
    /// sunk when each of its cells is hit.
    /// </summary>
    class Ship
    {
        private readonly List<Cell> hits = new List<Cell>();

        private Ship(int key, ShipType type)
        {
            Key = key;
            ShipType = type;
        }

        /// <summary>The ship's kind as listed under this key in Helpers.Ships.</summary>
        public int Key { get; private set; }
        public ShipType ShipType { get; private set; }
        public int Size { get { return (int)ShipType; } }
        public IList<Cell> PlacedCells { get; private set; }

        /// <summary>A new ship of the type, added to the owner's fleet.</summary>
        public static Ship CreateShip(int key, ShipType type, Player owner)
        {
            Ship ship = new Ship(key, type);
            if (owner != null) owner.ships.Add(ship);
            return ship;
        }

        /// <summary>The size of the type as the list shows it beside the ship's name.</summary>
        public static string ToDisplay(ShipType type)
        {
            return " (" + (int)type + ")";
        }

        public void SetPlace(IList<Cell> cells)
        {
            PlacedCells = cells;
        }

        public bool Occupies(Cell cell)
        {
            return PlacedCells != null && PlacedCells.Contains(cell);
        }

        internal void Hit(Cell cell)
        {
            if (!hits.Contains(cell)) hits.Add(cell);
        }

        internal bool IsHit(Cell cell)
        {
            return hits.Contains(cell);
        }

        public bool IsSunk()
        {
            return PlacedCells != null && PlacedCells.All(hits.Contains);
        }
    }
}
