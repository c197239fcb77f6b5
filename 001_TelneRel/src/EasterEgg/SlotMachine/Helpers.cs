using System;
using System.Drawing;
using System.IO;

namespace TelneRel.EasterEgg.SlotMachine
{
    /// <summary>
    /// The reel symbols as base64 PNG, 104x70 like the reels draw them. The symbol art is not here:
    /// each is a placeholder of one flat colour of its own, so that the reels can be told apart.
    /// </summary>
    static class Helpers
    {
        public static Image StringToImage(string imageString)
        {
            using (MemoryStream ms = new MemoryStream(Convert.FromBase64String(imageString)))
            using (Image image = Image.FromStream(ms))
                return new Bitmap(image);
        }

        public static readonly string prune = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcklEQVR42u3QQQkAAAgEsOtjJbF/DDv4EwZLsEw1B1EgTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJE/fTAjDycajADUD1AAAAAElFTkSuQmCC";
        public static readonly string apple = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcUlEQVR42u3QQQkAAAgEsEty/aMYyw7+hMESLNNyEAXixIkThzhx4sSJQ5w4ceLEIU6cOHGIEydOnDjEiRMnThzixIkThzhx4sSJQ5w4ceLEIU6cOHGIEydOnDjEiRMnThzixIkThzhx4sSJQ5w4cT8tK6rjZd3DW7wAAAAASUVORK5CYII=";
        public static readonly string strawberry = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcklEQVR42u3QQQkAAAgEsAtmEvtjDjv4EwZLsEw1B1EgTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJE/fTAkZNOLeBlvxfAAAAAElFTkSuQmCC";
        public static readonly string bell = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAc0lEQVR42u3QQQkAAAgEsItj/xTGMYId/AmDJVimi4MoECdOnDjEiRMnThzixIkTJw5x4sSJQ5w4ceLEIU6cOHHiECdOnDjEiRMnThzixIkTJw5x4sSJQ5w4ceLEIU6cOHHiECdOnDjEiRMnThzixIn7aQFOPlUcpDqv1QAAAABJRU5ErkJggg==";
        public static readonly string cherry = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcElEQVR42u3QQQkAAAgEsEtibPNeB3/CYAmWzXAQBeLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhxPxVS0P/eu8K/nwAAAABJRU5ErkJggg==";
        public static readonly string diamond = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcUlEQVR42u3QQQkAAAgEsIttROMYwQ7+hMESLNXDQRSIEydOHOLEiRMnDnHixIkThzhx4sQhTpw4ceIQJ06cOHGIEydOHOLEiRMnDnHixIkThzhx4sQhTpw4ceIQJ06cOHGIEydOHOLEiRMnDnHixP20CtE4ozcnP5AAAAAASUVORK5CYII=";
        public static readonly string grape = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcUlEQVR42u3QQQkAAAgEsMtkMDMZ1Q7+hMESLF3DQRSIEydOHOLEiRMnDnHixIkThzhx4sQhTpw4ceIQJ06cOHGIEydOHOLEiRMnDnHixIkThzhx4sQhTpw4ceIQJ06cOHGIEydOHOLEiRMnDnHixP208euODlY6sYUAAAAASUVORK5CYII=";
        public static readonly string lemon = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcklEQVR42u3QMQ0AAAgDsOnEvwBuLjzwkTSpgma6OIgCceLEiUOcOHHixCFOnDhx4hAnTpw4xIkTJ04c4sSJEycOceLEiUOcOHHixCFOnDhx4hAnTpw4xIkTJ04c4sSJEycOceLEiUOcOHHixCFOnLifFjnKcYHvvdMdAAAAAElFTkSuQmCC";
        public static readonly string banana = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcUlEQVR42u3QQQkAAAgEsOuPJU2iHfwJgyVYpouDKBAnTpw4xIkTJ04c4sSJEycOceLEiUOcOHHixCFOnDhx4hAnTpw4xIkTJ04c4sSJEycOceLEiUOcOHHixCFOnDhx4hAnTpw4xIkTJ04c4sSJ+2kBXx/jPXPoUQcAAAAASUVORK5CYII=";
        public static readonly string orange = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcUlEQVR42u3QQQkAAAgEsAthbBP7soM/YbAEy3RxEAXixIkThzhx4sSJQ5w4ceLEIU6cOHGIEydOnDjEiRMnThzixIkThzhx4sSJQ5w4ceLEIU6cOHGIEydOnDjEiRMnThzixIkThzhx4sSJQ5w4cT8tYj+OBK6xNJIAAAAASUVORK5CYII=";
        public static readonly string watermelon = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcElEQVR42u3QQQkAAAgEsAt2iU1pB3/CYAmWTjmIAnHixIlDnDhx4sQhTpw4ceIQJ06cOMSJEydOHOLEiRMnDnHixIlDnDhx4sQhTpw4ceIQJ06cOMSJEydOHOLEiRMnDnHixIlDnDhx4sQhTpy4nxZkKTjBY2Ea/QAAAABJRU5ErkJggg==";
        public static readonly string horseshoe = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAbUlEQVR42u3QMQ0AAAwDoGqv8nrYtwQkkHISBeLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhx4sQhTpw4cYgTJ06cOMSJEydOHOLEiROHOHHixIlDnDhxPw3BcVUmNOBQ+AAAAABJRU5ErkJggg==";
        public static readonly string quatrefoil = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAcklEQVR42u3QQQkAAAgEsAthCNPZ/2kHf8JgCZaa5iAKxIkTJw5x4sSJE4c4ceLEiUOcOHHiECdOnDhxiBMnTpw4xIkTJw5x4sSJE4c4ceLEiUOcOHHiECdOnDhxiBMnTpw4xIkTJw5x4sSJE4c4ceJ+WrtM42+gWaHIAAAAAElFTkSuQmCC";
        public static readonly string crown = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAc0lEQVR42u3QQQkAAAgEsAth/wDGMZEd/AmDJVimi4MoECdOnDjEiRMnThzixIkTJw5x4sSJQ5w4ceLEIU6cOHHiECdOnDjEiRMnThzixIkTJw5x4sSJQ5w4ceLEIU6cOHHiECdOnDjEiRMnThzixIn7aQHnIHGVbZl+HwAAAABJRU5ErkJggg==";
        public static readonly string bar = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAbklEQVR42u3QMQ0AAAwDoCqpf5n1sG8JSCDlJArEiRMnDnHixIkThzhx4sSJQ5w4ceIQJ06cOHGIEydOnDjEiRMnDnHixIkThzhx4sSJQ5w4ceIQJ06cOHGIEydOnDjEiRMnDnHixIkThzhx4n4aqYr/6KeTWIQAAAAASUVORK5CYII=";
        public static readonly string seven = "iVBORw0KGgoAAAANSUhEUgAAAGgAAABGCAIAAACv2EawAAAAb0lEQVR42u3QQQkAAAgAsesf1Bx28CcMlmBNcaBAnDhx4hAnTpw4cYgTJ06cOMSJEycOceLEiROHOHHixIlDnDhx4hAnTpw4cYgTJ06cOMSJEycOceLEiROHOHHixIlDnDhx4lAgTpw4cYgTJ+6pBbpIjhia9Q7CAAAAAElFTkSuQmCC";
    }
}
