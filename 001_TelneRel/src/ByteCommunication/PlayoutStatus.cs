using System.Security.Cryptography;

namespace TelneRel.ByteCommunication
{
}
