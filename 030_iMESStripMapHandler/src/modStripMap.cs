/*
 * Packs one strip-map cell into an 8-byte record: each method turns coordinates, a number, a
 * status and an attach flag into bytes with BitConverter and takes chosen bytes in a fixed order.
 * The methods share no state and can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace iMESStripMapHandler
{
    public static class modStripMap
    {
        public enum BinResult
        {
            Pass = 0,
            Fail = 1,
            /// <summary>
            /// Negative values still fit the one byte kept per record: -1 is written as 0xFF and -2
            /// as 0xFE.
            /// </summary>
            Dummy = -1,
            Marking = -2
        }

        public enum AttachStatus
        {
            Done = 1,
            NotYet = 0
        }

        public enum ChipStatus
        {
            Pass = 0,
            Fail = 1,
            Empty = 2
        }

        public static byte[] GenerateWaferDieByteArray(int XAxisValue, int YAxisValue, int BinNo, BinResult BinResult, AttachStatus AttachStatus)
        {
            byte[] byteMoveX = BitConverter.GetBytes(XAxisValue);
            byte[] byteMoveY = BitConverter.GetBytes(YAxisValue);
            byte[] byteBinResult = BitConverter.GetBytes((int)BinResult);
            byte[] byteBinNo = BitConverter.GetBytes((Int16)BinNo);
            byte[] byteAttachStatus = BitConverter.GetBytes((int)AttachStatus);

            // On a little-endian machine, index 1 then 0 writes the low 16 bits high byte first,
            // so X = 300 (0x012C) gives 0x01, 0x2C; higher bytes are dropped.
            List<byte> byteResult = new List<byte>() {byteMoveX[1], byteMoveX[0], byteMoveY[1],
                byteMoveY[0], byteBinResult[0], byteBinNo[1], byteBinNo[0], byteAttachStatus[0]};

            return byteResult.ToArray();
        }

        public static byte[] GenerateSubstrateSubChipByteArray(int XAxisValue, int YAxisValue, int SubstrateSubChip, ChipStatus ChipStatus, AttachStatus AttachStatus)
        {
            byte[] byteMoveX = BitConverter.GetBytes(XAxisValue);
            byte[] byteMoveY = BitConverter.GetBytes(YAxisValue);
            byte[] byteSubstrateSubChip = BitConverter.GetBytes((Int16)SubstrateSubChip);
            byte[] byteChipStatus = BitConverter.GetBytes((int)ChipStatus);
            byte[] byteAttachStatus = BitConverter.GetBytes((int)AttachStatus);

            // The two-byte sub-chip number comes before the one-byte status, the reverse of the
            // die record's order.
            List<byte> byteResult = new List<byte>() {byteMoveX[1], byteMoveX[0], byteMoveY[1],
                byteMoveY[0], byteSubstrateSubChip[1], byteSubstrateSubChip[0], byteChipStatus[0], byteAttachStatus[0]};

            return byteResult.ToArray();
        }

    }
}
