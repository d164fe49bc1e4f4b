/*
 * Supplies named Int64 option codes through instance methods, each of which returns one private
 * static field. Callers create an instance with the empty constructor and read the codes they
 * need. No method takes input or changes state, so calls can come in any order. Within each option
 * group, the values are small counts shifted to one bit position, and each group has its own bit
 * range, so one value from each group can be added into a single mask. The check-out status and
 * rights codes use their own small number spaces instead.
 */
using System;
using SourceSafeTypeLib;

namespace GarteRen
{
    public class GarteRen
    {
        /// <summary>
        /// Holds no instance state; every instance returns the same shared static values.
        /// </summary>
        public GarteRen()
        {
        }

        /// <summary>
        /// The status codes 0, 1 and 2 are plain alternatives, not bits, so compare them with
        /// equality. A bitwise test against NotCheckedOut, which is 0, can never succeed.
        /// </summary>
        private static Int64 Flag_NotCheckedOut = 0;
        private static Int64 Flag_CheckedOutMe = 2;
        private static Int64 Flag_CheckedOut = 1;

        public Int64 FlagNotCheckedOut()
        {
            return Flag_NotCheckedOut;
        }

        public Int64 FlagCheckedOutMe()
        {
            return Flag_CheckedOutMe;
        }

        public Int64 FlagCheckedOut()
        {
            return Flag_CheckedOut;
        }


        /// <summary>
        /// The values are 1, 2 and 3 times 2^24 (Ask, Yes, No). No (50331648) equals Yes plus Ask,
        /// so read this field by masking with 50331648 and comparing the result, not by testing
        /// single bits.
        /// </summary>
        private static Int64 Flag_CheckInUnChangedNo = 50331648;
        private static Int64 Flag_CheckInUnChangedYes = 33554432;
        private static Int64 Flag_CheckInUnChangedAsk = 16777216;

        public Int64 FlagCheckInUnChangedNo()
        {
            return Flag_CheckInUnChangedNo;
        }

        public Int64 FlagCheckInUnChangedYes()
        {
            return Flag_CheckInUnChangedYes;
        }

        public Int64 FlagCheckInUnChangedAsk()
        {
            return Flag_CheckInUnChangedAsk;
        }


        /// <summary>
        /// Same pattern at 2^20 (1048576): Auto is 1, Binary is 2 and Text is 3 times that base.
        /// </summary>
        private static Int64 Flag_FileTypeBinary = 2097152;
        private static Int64 Flag_FileTypeText = 3145728;
        private static Int64 Flag_FileTypeAuto = 1048576;

        public Int64 FlagFileTypeBinary()
        {
            return Flag_FileTypeBinary;
        }

        public Int64 FlagFileTypeText()
        {
            return Flag_FileTypeText;
        }

        public Int64 FlagFileTypeAuto()
        {
            return Flag_FileTypeAuto;
        }


        /// <summary>
        /// At 2^4: CR is 16, LF is 32, and CRLF is 48, which is CR and LF together.
        /// </summary>
        private static Int64 Flag_EOL_CR = 16;
        private static Int64 Flag_EOL_CRLF = 48;
        private static Int64 Flag_EOL_LF = 32;

        public Int64 FlagEOL_CR()
        {
            return Flag_EOL_CR;
        }

        public Int64 FlagEOL_CRLF()
        {
            return Flag_EOL_CRLF;
        }

        public Int64 FlagEOL_LF()
        {
            return Flag_EOL_LF;
        }


        /// <summary>
        /// At 2^9 (512): Full is 1, Time is 2, CheckSum is 3 and Fail is 4 times the base. Fail
        /// (2048) reaches bit 11, so this group spans bits 9 through 11.
        /// </summary>
        private static Int64 Flag_CompareFileFull = 512;
        private static Int64 Flag_CompareFileCheckSum = 1536;
        private static Int64 Flag_CompareFileTime = 1024;
        private static Int64 Flag_CompareFileFail = 2048;

        public Int64 FlagCompareFileFull()
        {
            return Flag_CompareFileFull;
        }

        public Int64 FlagCompareFileCheckSum()
        {
            return Flag_CompareFileCheckSum;
        }

        public Int64 FlagCompareFileTime()
        {
            return Flag_CompareFileTime;
        }

        public Int64 FlagCompareFileFail()
        {
            return Flag_CompareFileFail;
        }


        /// <summary>
        /// At 2^14: No is 1 and Yes is 2 times the base.
        /// </summary>
        private static Int64 Flag_ForceDirYes = 32768;
        private static Int64 Flag_ForceDirNo = 16384;

        public Int64 FlagForceDirYes()
        {
            return Flag_ForceDirYes;
        }

        public Int64 FlagForceDirNo()
        {
            return Flag_ForceDirNo;
        }


        /// <summary>
        /// At 2^12 the groups do not collide. For example, RecursiveYes plus FileTypeText gives
        /// 8192 + 3145728 = 3153920, and both parts can be masked back out.
        /// </summary>
        private static Int64 Flag_RecursiveYes = 8192;
        private static Int64 Flag_RecursiveNo = 4096;

        public Int64 FlagRecursiveYes()
        {
            return Flag_RecursiveYes;
        }

        public Int64 FlagRecursiveNo()
        {
            return Flag_RecursiveNo;
        }


        /// <summary>
        /// At 2^2: Now is 4, Mod is 8 and Upd is 12.
        /// </summary>
        private static Int64 Flag_SetFileTimeMod = 8;
        private static Int64 Flag_SetFileTimeNow = 4;
        private static Int64 Flag_SetFileTimeUpd = 12;

        public Int64 FlagSetFileTimeMod()
        {
            return Flag_SetFileTimeMod;
        }

        public Int64 FlagSetFileTimeNow()
        {
            return Flag_SetFileTimeNow;
        }

        public Int64 FlagSetFileTimeUpd()
        {
            return Flag_SetFileTimeUpd;
        }


        /// <summary>
        /// At 2^6 (64): Ask is 1, Replace is 2, Skip is 3 and Merge is 4 times the base. Merge
        /// (256) puts this group in bits 6 through 8, just below CompareFile.
        /// </summary>
        private static Int64 Flag_ReplaceLocalAsk = 64;
        private static Int64 Flag_ReplaceLocalMerge = 256;
        private static Int64 Flag_ReplaceLocalReplace = 128;
        private static Int64 Flag_ReplaceLocalSkip = 192;

        public Int64 FlagReplaceLocalAsk()
        {
            return Flag_ReplaceLocalAsk;
        }

        public Int64 FlagReplaceLocalMerge()
        {
            return Flag_ReplaceLocalMerge;
        }

        public Int64 FlagReplaceLocalReplace()
        {
            return Flag_ReplaceLocalReplace;
        }

        public Int64 FlagReplaceLocalSkip()
        {
            return Flag_ReplaceLocalSkip;
        }


        /// <summary>
        /// At 2^22: No is 1 and Yes is 2 times the base.
        /// </summary>
        private static Int64 Flag_StoreLatestVersionYes = 8388608;
        private static Int64 Flag_StoreLatestVersionNo = 4194304;

        public Int64 FlagStoreLatestVersionYes()
        {
            return Flag_StoreLatestVersionYes;
        }

        public Int64 FlagStoreLatestVersionNo()
        {
            return Flag_StoreLatestVersionNo;
        }


        /// <summary>
        /// At 2^18: No is 1, Yes is 2 and NoReplace is 3 times the base.
        /// </summary>
        private static Int64 Flag_DeleteLocalCopyYes = 524288;
        private static Int64 Flag_DeleteLocalCopyNo = 262144;
        private static Int64 Flag_DeleteLocalCopyNoReplace = 786432;

        public Int64 FlagDeleteLocalCopyYes()
        {
            return Flag_DeleteLocalCopyYes;
        }

        public Int64 FlagDeleteLocalCopyNo()
        {
            return Flag_DeleteLocalCopyNo;
        }

        public Int64 FlagDeleteLocalCopyNoReplace()
        {
            return Flag_DeleteLocalCopyNoReplace;
        }

        /// <summary>
        /// ReadOnly, CheckInOut, AddRename and Destroy are single bits, and All (15) is their sum.
        /// Inherited (16) lies outside All. The values 4 and 8 are the same as SetFileTimeNow and
        /// SetFileTimeMod, so rights cannot be mixed into an option mask and still be read back.
        /// </summary>
        private static Int64 Flag_Rights_AddRename = 4;
        private static Int64 Flag_Rights_All = 15;
        private static Int64 Flag_Rights_CheckInOut = 2;
        private static Int64 Flag_Rights_Destroy = 8;
        private static Int64 Flag_Rights_Inherited = 16;
        private static Int64 Flag_Rights_ReadOnly = 1;

        public Int64 FlagRights_AddRename()
        {
            return Flag_Rights_AddRename;
        }

        public Int64 FlagRights_All()
        {
            return Flag_Rights_All;
        }

        public Int64 FlagRights_CheckInOut()
        {
            return Flag_Rights_CheckInOut;
        }

        public Int64 FlagRights_Destroy()
        {
            return Flag_Rights_Destroy;
        }

        public Int64 FlagRights_Inherited()
        {
            return Flag_Rights_Inherited;
        }

        public Int64 FlagRights_ReadOnly()
        {
            return Flag_Rights_ReadOnly;
        }


        /// <summary>
        /// These fill bits 26 and 27 as 1 and 2 times 2^26. Here Yes is the smaller value, the
        /// reverse of the Recursive or KeepCheckedOut order.
        /// </summary>
        private static Int64 Flag_GetLocalCopyYes = 67108864;
        private static Int64 Flag_GetLocalCopyNo = 134217728;

        public Int64 FlagGetLocalCopyYes()
        {
            return Flag_GetLocalCopyYes;
        }

        public Int64 FlagGetLocalCopyNo()
        {
            return Flag_GetLocalCopyNo;
        }


        /// <summary>
        /// No sets bit 30. Yes is 0, so adding it to a mask changes nothing, and it can only be
        /// recognised by bit 30 being clear.
        /// </summary>
        private static Int64 Flag_IncludeFileHistoryNo = 1073741824;
        private static Int64 Flag_IncludeFileHistoryYes = 0;

        public Int64 FlagIncludeFileHistoryNo()
        {
            return Flag_IncludeFileHistoryNo;
        }

        public Int64 FlagIncludeFileHistoryYes()
        {
            return Flag_IncludeFileHistoryYes;
        }


        /// <summary>
        /// At 2^16: No is 1 and Yes is 2 times the base.
        /// </summary>
        private static Int64 Flag_KeepCheckedOutYes = 131072;
        private static Int64 Flag_KeepCheckedOutNo = 65536;

        public Int64 FlagKeepCheckedOutYes()
        {
            return Flag_KeepCheckedOutYes;
        }

        public Int64 FlagKeepCheckedOutNo()
        {
            return Flag_KeepCheckedOutNo;
        }



        /// <summary>
        /// These are bits 28 and 29. Only IncludeFileHistory's bit 30 lies above them.
        /// </summary>
        private static Int64 Flag_MultipleCheckOutNo = 268435456;
        private static Int64 Flag_MultipleCheckOutYes = 536870912;

        public Int64 FlagMultipleCheckOutNo()
        {
            return Flag_MultipleCheckOutNo;
        }

        public Int64 FlagMultipleCheckOutYes()
        {
            return Flag_MultipleCheckOutYes;
        }
    }
}
