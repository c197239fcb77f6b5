using System;

namespace TelneRel.EasterEgg.Byte.Wars
{
}
