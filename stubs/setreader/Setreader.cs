// Stand-in for the ID-card reader's driver (setreader.Setreader), a device that can't be had here.
// The driver puts a card's number into CardNo[0] and sets DoCard for the window that ReceiveHandle
// names; a test or a try presents a card by setting them the same way.
using System;

namespace setreader
{
    public static class Setreader
    {
        public static IntPtr ReceiveHandle;
        public static bool DoCard;
        public static string[] CardNo = new string[1];
    }
}
