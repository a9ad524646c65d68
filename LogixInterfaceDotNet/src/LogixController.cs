using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace LogixInterfaceDotNet
{
    /// <summary>
    /// This class implements the IDisposable interface.
    /// It provides a receptacle for the destructor method that we need to close the plc device.
    /// </summary>
    public class LogixController
        : IDisposable
    {
        // Properties
        public string IPAddress { get; }

        // Constants
        private const int MAX_STRING_LENGTH = 0x400;

        // Members
        private bool m_disposed;
        /// <summary>
        /// Opaque pointer to the native controller object. It is created in a constructor, passed
        /// to every native call and released only in DeInit.
        /// </summary>
        private IntPtr m_plcHandle;

        // x86
        #region 32-bit DLL interface
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_Create_x86([MarshalAs(UnmanagedType.LPStr)]string ipAddress);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_CreateWithSlot_x86([MarshalAs(UnmanagedType.LPStr)]string ipAddress, byte processorSlot);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_CreateExtended_x86([MarshalAs(UnmanagedType.LPStr)] string ipAddress, byte processorSlot, bool isMicro800);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern void LI_Destroy_x86(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_OpenDevice_x86(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_CloseDevice_x86(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern bool LI_IsConnected_x86(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_GetTagType_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref int valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref long valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLWord_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref ulong valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadDInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref int valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUDInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref uint valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref short valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref ushort valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadSInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref sbyte valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUSInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref byte valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadBool_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref bool valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadReal_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref float valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLReal_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref double valueOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadString_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, StringBuilder valueOut, ulong maxStringLength);

        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]long[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLWordArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]ulong[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadDIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]int[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUDIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]uint[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]short[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]ushort[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadSIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]sbyte[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUSIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]byte[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadBoolArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray), Out] bool[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadRealArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]float[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLRealArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]double[] valuesOut);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadStringArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, ref IntPtr valuesOut, int maxStringLength);

        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, long valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLWord_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteDInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, int valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUDInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, uint valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, short valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ushort valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteSInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, sbyte valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUSInt_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, byte valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteBool_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, bool valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteReal_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, float valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLReal_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, double valueIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteString_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, [MarshalAs(UnmanagedType.LPStr)] string valueIn);

        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] long[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLWordArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] ulong[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteDIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] int[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUDIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] uint[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] short[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] ushort[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteSIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] sbyte[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUSIntArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] byte[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteBoolArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] bool[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteRealArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] float[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLRealArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] double[] valuesIn);
        [DllImport("LogixInterface_x86", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteStringArray_x86(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] string[] valuesIn);
        #endregion

        // x64
        #region 64-bit DLL interface
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_Create_x64([MarshalAs(UnmanagedType.LPStr)] string ipAddress);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_CreateWithSlot_x64([MarshalAs(UnmanagedType.LPStr)] string ipAddress, byte processorSlot);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr LI_CreateExtended_x64([MarshalAs(UnmanagedType.LPStr)] string ipAddress, byte processorSlot, bool isMicro800);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern void LI_Destroy_x64(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_OpenDevice_x64(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_CloseDevice_x64(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern bool LI_IsConnected_x64(IntPtr PtrCLogixController);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_GetTagType_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref int valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref long valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLWord_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref ulong valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadDInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref int valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUDInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref uint valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref short valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref ushort valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadSInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref sbyte valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUSInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref byte valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadBool_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref bool valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadReal_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref float valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLReal_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ref double valueOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadString_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, StringBuilder valueOut, ulong maxStringLength);

        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]long[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLWordArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]ulong[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadDIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]int[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUDIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]uint[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]short[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]ushort[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadSIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]sbyte[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadUSIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]byte[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadBoolArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray), Out] bool[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadRealArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]float[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadLRealArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)]double[] valuesOut);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_ReadStringArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, ref IntPtr valuesOut, int maxStringLength);

        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, long valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLWord_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteDInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, int valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUDInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, uint valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, short valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ushort valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteSInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, sbyte valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUSInt_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, byte valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteBool_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, bool valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteReal_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, float valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLReal_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, double valueIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteString_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, [MarshalAs(UnmanagedType.LPStr)] string valueIn);

        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] long[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLWordArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] ulong[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteDIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] int[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUDIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] uint[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] short[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] ushort[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteSIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] sbyte[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteUSIntArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] byte[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteBoolArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] bool[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteRealArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] float[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteLRealArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] double[] valuesIn);
        [DllImport("LogixInterface_x64", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.Cdecl)]
        private static extern int LI_WriteStringArray_x64(IntPtr PtrCLogixController, [MarshalAs(UnmanagedType.LPStr)] string tagName, ulong arraySize, [MarshalAs(UnmanagedType.LPArray)] string[] valuesIn);
        #endregion

        /// <summary>
        /// Create a new LogixController instance.
        /// This default constructor references the local copy of libplctag.
        /// </summary>
        /// <param name="ipAddress">IP address of the target ControlLogix/CompactLogix processor (IP)</param>
        public LogixController(string ipAddress)
        {
            // Stored only so error messages can name the device.
            this.IPAddress = ipAddress;

            // Both native libraries are declared, but a DllImport library loads on its first call,
            // so only the one matching the process bitness is ever loaded. The same branch appears
            // before every native call.
            if (Environment.Is64BitProcess)
            {
                m_plcHandle = LI_Create_x64(ipAddress);
            }
            else
            {
                // The handle is stored as returned. No check here rejects a null handle.
                m_plcHandle = LI_Create_x86(ipAddress);
            }
        }

        /// <summary>
        /// Create a new LogixController instance for native libplctag with specific ipaddr/procSlot
        /// </summary>
        /// <param name="ipAddress">IP address of the target ControlLogix/CompactLogix processor (IP)</param>
        /// <param name="processorSlot">The processor slot (in the chassis) where the target processor resides 
        /// (typically 0 for Standalone/Embedded CompactLogix, non-zero for chassis-based PLCs)</param>       
        public LogixController(string ipAddress, byte processorSlot)
        {
            this.IPAddress = ipAddress;

            if (Environment.Is64BitProcess)
            {
                // The processor slot is forwarded as-is. Whether 0 or another value is valid
                // depends on the chassis.
                m_plcHandle = LI_CreateWithSlot_x64(ipAddress, processorSlot);
            }
            else
            {
                m_plcHandle = LI_CreateWithSlot_x86(ipAddress, processorSlot);
            }
        }

        /// <summary>
        /// Create a new LogixController instance for native libplctag with specific ipaddr/procSlot and extended config
        /// </summary>
        /// <param name="ipAddress">IP address of the target ControlLogix/CompactLogix processor (IP)</param>
        /// <param name="processorSlot">The processor slot (in the chassis) where the target processor resides 
        /// (typically 0 for Standalone/Embedded CompactLogix, non-zero for chassis-based PLCs)</param>
        /// <param name="isMicro800">Indicates whether the target processor is a Micro800 series processor</param>
        public LogixController(string ipAddress, byte processorSlot, bool isMicro800)
        {
            this.IPAddress = ipAddress;

            if (Environment.Is64BitProcess)
            {
                // The Micro800 flag is forwarded to the native create call.
                m_plcHandle = LI_CreateExtended_x64(ipAddress, processorSlot, isMicro800);
            }
            else
            {
                m_plcHandle = LI_CreateExtended_x86(ipAddress, processorSlot, isMicro800);
            }
        }

        /// <summary>
        /// This calls the DeInit method that calls the underlying C++ destructor, passing it the C++ instance pointer.
        /// </summary>
        ~LogixController()
        {
            // Runs on the finalizer thread when Dispose was never called, releasing the native
            // object the GC cannot see.
            DeInit();
        }

        /// <summary>
        /// This is the IDisposable interface implementation.
        /// The LogixController class inherits that interface but only uses it to 
        /// provide the receptacle for the actual destructor.
        /// </summary>
        void IDisposable.Dispose()
        {
            // A second Dispose returns here, so the native object is never destroyed twice through
            // this path.
            if (m_disposed)
            {
                return;
            }

            // The device is closed and the native object destroyed before the finalizer is
            // suppressed, so an exception here leaves finalization in place.
            DeInit();
            // After an explicit dispose the finalizer must not run DeInit again on a handle that
            // is already destroyed.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Clean-up the C# stuff and invoke the C++ destructor.
        /// </summary>
        private void DeInit()
        {
            // An open connection is closed before the native object is destroyed, so its socket
            // and other resources are released first.
            if (IsConnected())
            {
                CloseDevice();
            }

            if (Environment.Is64BitProcess)
            {
                // Destroy must match the library the handle came from, and this branch uses the
                // same bitness test as the constructors.
                LI_Destroy_x64(m_plcHandle);
            }
            else
            {
                LI_Destroy_x86(m_plcHandle);
            }

            // Set only after destruction, so an exception from the native calls leaves the object
            // marked as not disposed.
            m_disposed = true;
        }

        /// <summary>
        /// Check whether the PLC is connected.
        /// </summary>
        /// <returns>Returns true if the PLC device is connected, or false otherwise.</returns>
        public bool IsConnected()
        {
            if (Environment.Is64BitProcess)
            {
                return LI_IsConnected_x64(m_plcHandle);
            }

            return LI_IsConnected_x86(m_plcHandle);
        }

        /// <summary>
        /// Open the PLC device so it is using resources (file, socket, etc.) 
        /// and gen ready to call native methods.
        /// </summary>
        /// <exception cref="CIPErrorException">This exception is thrown if the device fails to open.</exception>
        public void OpenDevice()
        {
            // The initial UnknownError is always overwritten by one of the two branches below.
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_OpenDevice_x64(m_plcHandle);
            }
            else
            {
                rc = (CIPErrorCode)LI_OpenDevice_x86(m_plcHandle);
            }

            // Any code other than Success is treated as failure, and the device address is carried in
            // the message.
            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to open PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Close the PLC device so it releases its resources,
        /// which is mandatory to do before shutting down execution of the .NET thread.
        /// </summary>
        public void CloseDevice()
        {
            if (Environment.Is64BitProcess)
            {
                // The native return code is ignored, so closing never throws from here.
                LI_CloseDevice_x64(m_plcHandle);
            }
            else
            {
                LI_CloseDevice_x86(m_plcHandle);
            }
        }

        /// <summary>
        /// Get the type of a tag as a .NET System.Type.
        /// This is useful when reading a tag, because the .NET programmer
        /// doesn't know what the type is and needs to deduce it.
        /// </summary>
        /// <param name="tagName">Name of the tag to look up</param>
        /// <returns>CIP data type</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        /// <exception cref="Exception">This exception is thrown if we read a tag whose type we don't support.</exception>
        public Type GetTagType(string tagName)
        {
            // Stays 0 unless the native call fills it. It is only used when the return code is
            // Success.
            int valueOut = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_GetTagType_x64(m_plcHandle, tagName, ref valueOut);
            }
            else
            {
                rc = (CIPErrorCode)LI_GetTagType_x86(m_plcHandle, tagName, ref valueOut);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to get tag type for tag \"{tagName}\"");
            }

            // The raw native code is reinterpreted as a CIPDataType. Values with no matching member
            // still cast and then reach the default branch.
            CIPDataType cipType = (CIPDataType)valueOut;

            switch (cipType)
            {
                case CIPDataType.BoolType: return typeof(bool);
                case CIPDataType.UDIntType: return typeof(uint);
                case CIPDataType.UIntType: return typeof(ushort);
                case CIPDataType.LWordType: return typeof(ulong);
                case CIPDataType.USIntType: return typeof(byte);
                case CIPDataType.DIntType: return typeof(int);
                case CIPDataType.IntType: return typeof(short);
                case CIPDataType.LIntType: return typeof(long);
                case CIPDataType.SIntType: return typeof(sbyte);
                case CIPDataType.RealType: return typeof(float);
                case CIPDataType.LRealType: return typeof(double);
                case CIPDataType.StringType: return typeof(string);
                // Both string type codes map to the same .NET string type.
                case CIPDataType.LogixStringType: return typeof(string);
                    
                default:
                    // An unmapped type code throws a plain Exception, not a CIPErrorException, and
                    // the raw code is included in the message.
                    throw new Exception($"Invalid data type: {valueOut}");
            }
        }

        /// <summary>
        /// When enumerating stuff, this method comes in handy to make sure
        /// that the System.Type is accepted and supported for enumeration.
        /// </summary>
        /// <param name="type">The System.Type we need to check for validity</param>
        /// <returns>Returns true if the type is supported, or false otherwise.</returns>
        public static bool IsValidCIPType(Type type)
        {
            // The set matches the scalar types that ReadTag and WriteTag accept.
            return type == typeof(bool) ||
                   type == typeof(byte)  ||
                   type == typeof(sbyte) ||
                   type == typeof(ushort) ||
                   type == typeof(short) ||
                   type == typeof(uint)  ||
                   type == typeof(int) ||
                   type == typeof(ulong) ||
                   type == typeof(long) ||
                   type == typeof(float) ||
                   type == typeof(double) ||
                   type == typeof(string);
        }

        // Read
        /// <summary>
        /// This method reads a tag that should be a scalar of the given type 
        /// but the upper layer doesn't know that, so we get a typeof() value and can 
        /// then branch and call the type-specific method.
        /// </summary>
        /// <param name="tagName">The name of the tag to read</param>
        /// <param name="type">The System.Type we need to get as the return type</param>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public object ReadTag(string tagName, Type type)
        {
            // Array types are rejected up front. The array size is unknown here and must be given
            // to a Read*Array method.
            if (type.IsArray)
            {
                throw new Exception("CIP array type is not valid for ReadTag (use ReadArray): \"" + type.FullName + "\"");
            }

            if (type == typeof(bool))
            {
                return ReadBool(tagName);
            }

            if (type == typeof(byte))
            {
                return ReadUSInt(tagName);
            }

            if (type == typeof(sbyte))
            {
                return ReadSInt(tagName);
            }

            if (type == typeof(ushort))
            {
                return ReadUInt(tagName);
            }

            if (type == typeof(short))
            {
                return ReadInt(tagName);
            }

            if (type == typeof(uint))
            {
                return ReadUDInt(tagName);
            }

            if (type == typeof(int))
            {
                return ReadDInt(tagName);
            }

            if (type == typeof(ulong))
            {
                return ReadLWord(tagName);
            }

            if (type == typeof(long))
            {
                return ReadLInt(tagName);
            }

            if (type == typeof(float))
            {
                return ReadReal(tagName);
            }

            if (type == typeof(double))
            {
                return ReadLReal(tagName);
            }

            if (type == typeof(string))
            {
                return ReadString(tagName);
            }

            // Any type outside the twelve supported scalars ends here.
            throw new Exception("Unknown CIP type for ReadTag: \"" + type.FullName + "\"");
        }

        /// <summary>
        /// Read an LInt (64-bit signed integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to be read</param>
        /// <returns>The LInt tag value that was read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public long ReadLInt(string tagName)
        {
            // Initial value matters only on success, when the native call has overwritten it.
            long resultInt64 = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadLInt_x64(m_plcHandle, tagName, ref resultInt64);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLInt_x86(m_plcHandle, tagName, ref resultInt64);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return resultInt64;
        }

        /// <summary>
        /// Read an LWord (64-bit unsigned integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to be read</param>
        /// <returns>The LWord tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public ulong ReadLWord(string tagName)
        {
            ulong the64BitVal = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadLWord_x64(m_plcHandle, tagName, ref the64BitVal);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLWord_x86(m_plcHandle, tagName, ref the64BitVal);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return the64BitVal;
        }

        /// <summary>
        /// Read a DInt (32-bit signed integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to be read</param>
        /// <returns>The DInt tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public int ReadDInt(string tagName)
        {
            int the32BitVal = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadDInt_x64(m_plcHandle, tagName, ref the32BitVal);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadDInt_x86(m_plcHandle, tagName, ref the32BitVal);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return the32BitVal;
        }

        /// <summary>
        /// Read a UDInt (32-bit unsigned integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name read</param>
        /// <returns>The UDInt tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public uint ReadUDInt(string tagName)
        {
            uint theU32Val = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUDInt_x64(m_plcHandle, tagName, ref theU32Val);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUDInt_x86(m_plcHandle, tagName, ref theU32Val);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theU32Val;
        }

        /// <summary>
        /// Read an Int (16-bit signed integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The Int tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public short ReadInt(string tagName)
        {
            short theS16Val = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadInt_x64(m_plcHandle, tagName, ref theS16Val);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadInt_x86(m_plcHandle, tagName, ref theS16Val);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theS16Val;
        }

        /// <summary>
        /// Read a UInt (16-bit unsigned integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The UInt tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public ushort ReadUInt(string tagName)
        {
            ushort theU16Val = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUInt_x64(m_plcHandle, tagName, ref theU16Val);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUInt_x86(m_plcHandle, tagName, ref theU16Val);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theU16Val;
        }

        /// <summary>
        /// Read an SInt (8-bit signed integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The SInt tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public sbyte ReadSInt(string tagName)
        {
            sbyte theS8Val = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadSInt_x64(m_plcHandle, tagName, ref theS8Val);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadSInt_x86(m_plcHandle, tagName, ref theS8Val);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theS8Val;
        }

        /// <summary>
        /// Read a USInt (8-bit unsigned integer) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The USInt tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public byte ReadUSInt(string tagName)
        {
            byte theU8Val = 0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUSInt_x64(m_plcHandle, tagName, ref theU8Val);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUSInt_x86(m_plcHandle, tagName, ref theU8Val);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theU8Val;
        }

        /// <summary>
        /// Read a Bool from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The Bool tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public bool ReadBool(string tagName)
        {
            bool theBoolVal = false;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadBool_x64(m_plcHandle, tagName, ref theBoolVal);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadBool_x86(m_plcHandle, tagName, ref theBoolVal);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theBoolVal;
        }

        /// <summary>
        /// Read a Real (32-bit floating-point precision) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The Real tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public float ReadReal(string tagName)
        {
            float theFltVal = 0.0f;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadReal_x64(m_plcHandle, tagName, ref theFltVal);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadReal_x86(m_plcHandle, tagName, ref theFltVal);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theFltVal;
        }

        /// <summary>
        /// Read an LReal (64-bit floating-point precision) from the named controller tag.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <returns>The Real tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public double ReadLReal(string tagName)
        {
            double theDblVal = 0.0;
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadLReal_x64(m_plcHandle, tagName, ref theDblVal);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLReal_x86(m_plcHandle, tagName, ref theDblVal);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return theDblVal;
        }

        /// <summary>
        /// Read a String from the controller tag.
        /// </summary>
        /// <param name="tagName">The name of the tag on the controller to read</param>
        /// <returns>The String tag value read from the controller</returns>
        /// <exception cref="CIPErrorException">This exception is thrown if getting the tag type from the PLC device fails.</exception>
        public string ReadString(string tagName)
        {
            // The builder's capacity equals the length limit handed to the native call, so the
            // native side has room for up to MAX_STRING_LENGTH characters.
            StringBuilder resultBldr = new StringBuilder(MAX_STRING_LENGTH);
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadString_x64(m_plcHandle, tagName, resultBldr, MAX_STRING_LENGTH);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadString_x86(m_plcHandle, tagName, resultBldr, MAX_STRING_LENGTH);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            // Only the text the native side wrote up to its terminator is returned.
            return resultBldr.ToString();
        }

        /// <summary>
        /// Read a 64-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public long[] ReadLIntArray(string tagName, uint arraySize)
        {
            // An arraySize of 0 yields an empty array that is still passed to the native call. The
            // array length and arraySize always agree because the array is allocated from it.
            long[] cipArrayResult = new long[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                // The managed array is pinned and passed as a pointer, and the native side fills
                // it in place.
                rc = (CIPErrorCode)LI_ReadLIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 64-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public ulong[] ReadLWordArray(string tagName, uint arraySize)
        {
            ulong[] cipArrayResult = new ulong[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadLWordArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLWordArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 32-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public int[] ReadDIntArray(string tagName, uint arraySize)
        {
            int[] cipArrayResult = new int[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadDIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadDIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read 32-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public uint[] ReadUDIntArray(string tagName, uint arraySize)
        {
            uint[] cipArrayResult = new uint[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUDIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUDIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 16-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public short[] ReadIntArray(string tagName, uint arraySize)
        {
            short[] cipArrayResult = new short[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 16-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public ushort[] ReadUIntArray(string tagName, uint arraySize)
        {
            ushort[] cipArrayResult = new ushort[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read an 8-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public sbyte[] ReadSIntArray(string tagName, uint arraySize)
        {
            sbyte[] cipArrayResult = new sbyte[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadSIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadSIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read an 8-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public byte[] ReadUSIntArray(string tagName, uint arraySize)
        {
            byte[] cipArrayResult = new byte[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadUSIntArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadUSIntArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a boolean array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public bool[] ReadBoolArray(string tagName, uint arraySize)
        {
            bool[] cipArrayResult = new bool[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadBoolArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadBoolArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 32-bit floating-point precision array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public float[] ReadRealArray(string tagName, uint arraySize)
        {
            float[] cipArrayResult = new float[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadRealArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadRealArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a 64-bit floating-point array
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public double[] ReadLRealArray(string tagName, uint arraySize)
        {
            double[] cipArrayResult = new double[arraySize];
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadLRealArray_x64(m_plcHandle, tagName, arraySize, cipArrayResult);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadLRealArray_x86(m_plcHandle, tagName, arraySize, cipArrayResult);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            return cipArrayResult;
        }

        /// <summary>
        /// Read a string array.
        /// </summary>
        /// <param name="tagName">The tag name to read</param>
        /// <param name="arraySize">Amount of items to read</param>
        /// <returns>Array of values read</returns>
        /// <exception cref="CIPErrorException">This exception is thrown when the read fails.</exception>
        public string[] ReadStringArray(string tagName, uint arraySize)
        {
            // Native block that holds one pointer per string. IntPtr.Size follows the process
            // bitness, so 10 strings take 80 bytes in a 64-bit process and 40 bytes in a 32-bit
            // one.
            IntPtr cipStringArrayPtr = Marshal.AllocCoTaskMem(IntPtr.Size * (int)arraySize);
            // The managed copy of the buffer pointers is kept so every buffer can still be read
            // and freed after the native call returns.
            IntPtr[] stringInIntPtrArr = new IntPtr[(int)arraySize];

            for (int i = 0; i < stringInIntPtrArr.Length; i++)
            {
                // Each string gets its own unmanaged buffer of MAX_STRING_LENGTH (0x400 = 1024)
                // bytes, the same limit passed to the native read below.
                stringInIntPtrArr[i] = Marshal.AllocCoTaskMem(MAX_STRING_LENGTH); // C# CHAR codes are compatible w ANSI
            }

            // The pointer table is copied into the native block so the native side sees a
            // contiguous array of buffer pointers rather than a managed array.
            Marshal.Copy(stringInIntPtrArr, 0, cipStringArrayPtr, stringInIntPtrArr.Length);

            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_ReadStringArray_x64(m_plcHandle, tagName, arraySize, ref cipStringArrayPtr, MAX_STRING_LENGTH);
            }
            else
            {
                rc = (CIPErrorCode)LI_ReadStringArray_x86(m_plcHandle, tagName, arraySize, ref cipStringArrayPtr, MAX_STRING_LENGTH);
            }

            // On failure every per-string buffer and then the pointer table are released before
            // throwing, so a failed read leaks no unmanaged memory.
            if (rc != CIPErrorCode.Success)
            {
                for (int i = 0; i < stringInIntPtrArr.Length; i++)
                {
                    Marshal.FreeCoTaskMem(stringInIntPtrArr[i]);
                }

                Marshal.FreeCoTaskMem(cipStringArrayPtr);

                throw new CIPErrorException(rc, $"Failed to read tag \"{tagName}\" with PLC device at {IPAddress}");
            }

            // Convert the array of string pointers into an array of strings
            string[] cipStringArray = new string[arraySize];

            // Indexes run over the managed pointer copy, which has exactly arraySize entries.
            for (int i = 0; i < (int)arraySize; i++)
            {
                // Each buffer is read as an ANSI string up to its terminating null, and freed at
                // once after its value has been copied into a managed string.
                cipStringArray[i] = Marshal.PtrToStringAnsi(stringInIntPtrArr[i]);
                Marshal.FreeCoTaskMem(stringInIntPtrArr[i]);
            }

            // The pointer table is released last, after no buffer it points to is needed.
            Marshal.FreeCoTaskMem(cipStringArrayPtr);

            return cipStringArray;
        }

        // Write
        /// <summary>
        /// Write a tag of any scalar type to the PLC device.
        /// This is useful for dynamic code where we don't know the type of the tag to write to.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valuesIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteTag(string tagName, object[] valuesIn)
        {
            // This overload always treats the value as an array and hands it to WriteArray.
            WriteArray(tagName, valuesIn);
        }

        /// <summary>
        /// Write a tag of any scalar type to the PLC device.
        /// This is useful for dynamic code where we don't know the type of the tag to write to.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing data to the PLC tag fails.</exception>
        /// <exception cref="Exception">This exception is thrown if the tag we're trying to write is an unknown type.</exception>
        public void WriteTag(string tagName, object valueIn)
        {
            // A null value throws here before any type check, because GetType is called on it.
            if (valueIn.GetType().IsArray)
            {
                // A primitive array such as int[] is not an object[], so its elements are boxed
                // into one first.
                WriteArray(tagName, valueIn as object[] ?? ((Array)valueIn).Cast<object>().ToArray());
                return;
            }

            if (valueIn.GetType() == typeof(bool))
            {
                WriteBool(tagName, (bool)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(byte))
            {
                WriteUSInt(tagName, (byte)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(sbyte))
            {
                WriteSInt(tagName, (sbyte)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(short))
            {
                WriteInt(tagName, (short)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(ushort))
            {
                WriteUInt(tagName, (ushort)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(int))
            {
                WriteDInt(tagName, (int)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(uint))
            {
                WriteUDInt(tagName, (uint)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(long))
            {
                WriteLInt(tagName, (long)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(ulong))
            {
                WriteLWord(tagName, (ulong)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(float))
            {
                WriteReal(tagName, (float)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(double))
            {
                WriteLReal(tagName, (double)valueIn);
                return;
            }

            if (valueIn.GetType() == typeof(string))
            {
                WriteString(tagName, (string)valueIn);
                return;
            }

            // Exact type matches only. Types such as decimal or char fall through to this
            // exception rather than being converted.
            throw new Exception("Unknown type for WriteTag: \"" + valueIn.GetType().FullName + "\"");
        }

        /// <summary>
        /// Write an array of any type to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="Exception">This exception is thrown if we attempt to write an array of an unknown type to the PLC.</exception>
        public void WriteArray(string tagName, object[] valueIn)
        {
            Type elementType = valueIn.GetType().GetElementType();

            // An object[] of boxed values reports its element type as object, so the first
            // element's runtime type decides the target array type. If the array is empty or its
            // first element is null, the type stays object and the call ends in the unknown-type
            // exception below.
            if (elementType == typeof(object) && valueIn.Length > 0 && valueIn[0] != null)
            {
                elementType = valueIn[0].GetType();
            }

            if (elementType == typeof(bool))
            {
                Array source = Array.CreateInstance(typeof(bool), valueIn.Length);
                // Array.Copy unboxes each element into the typed array. An element whose runtime
                // type differs from the first element's makes the copy throw.
                Array.Copy(valueIn, source, valueIn.Length);
                WriteBoolArray(tagName, (bool[])source);
                return;
            }

            if (elementType == typeof(byte))
            {
                Array source = Array.CreateInstance(typeof(byte), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteUSIntArray(tagName, (byte[])source);
                return;
            }

            if (elementType == typeof(sbyte))
            {
                Array source = Array.CreateInstance(typeof(sbyte), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteSIntArray(tagName, (sbyte[])source);
                return;
            }

            if (elementType == typeof(short))
            {
                Array source = Array.CreateInstance(typeof(short), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteIntArray(tagName, (short[])source);
                return;
            }

            if (elementType == typeof(ushort))
            {
                Array source = Array.CreateInstance(typeof(ushort), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteUIntArray(tagName, (ushort[])source);
                return;
            }

            if (elementType == typeof(int))
            {
                Array source = Array.CreateInstance(typeof(int), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteDIntArray(tagName, (int[])source);
                return;
            }

            if (elementType == typeof(uint))
            {
                Array source = Array.CreateInstance(typeof(uint), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteUDIntArray(tagName, (uint[])source);
                return;
            }

            if (elementType == typeof(long))
            {
                Array source = Array.CreateInstance(typeof(long), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteLIntArray(tagName, (long[])source);
                return;
            }

            if (elementType == typeof(ulong))
            {
                Array source = Array.CreateInstance(typeof(ulong), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteLWordArray(tagName, (ulong[])source);
                return;
            }

            if (elementType == typeof(float))
            {
                Array source = Array.CreateInstance(typeof(float), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteRealArray(tagName, (float[])source);
                return;
            }

            if (elementType == typeof(double))
            {
                Array source = Array.CreateInstance(typeof(double), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteLRealArray(tagName, (double[])source);
                return;
            }

            if (elementType == typeof(string))
            {
                Array source = Array.CreateInstance(typeof(string), valueIn.Length);
                Array.Copy(valueIn, source, valueIn.Length);
                WriteStringArray(tagName, (string[])source);
                return;
            }

            // Reached for element types outside the supported CIP set, including an empty array or
            // one whose first element is null.
            throw new Exception("Unknown type for WriteArray: \"" + valueIn.GetType().FullName + "\"");
        }

        /// <summary>
        /// Write an LInt (64-bit signed integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteLInt(string tagName, long valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteLInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                // The attempted value is included in the message to aid diagnosis.
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an LWord (64-bit unsigned integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteLWord(string tagName, ulong valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteLWord_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLWord_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a DInt (32-bit signed integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteDInt(string tagName, int valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteDInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteDInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a UDInt (32-bit unsigned integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteUDInt(string tagName, uint valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUDInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUDInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an Int (16-bit signed integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteInt(string tagName, short valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an UInt (16-bit unsigned integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteUInt(string tagName, ushort valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an SInt (8-bit signed integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteSInt(string tagName, sbyte valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteSInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteSInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a USInt (8-bit unsigned integer) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteUSInt(string tagName, byte valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUSInt_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUSInt_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a Bool to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteBool(string tagName, bool valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteBool_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteBool_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a Real (32-bit floating-point precision) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteReal(string tagName, float valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteReal_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteReal_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an LReal (64-bit floating-point precision) to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        public void WriteLReal(string tagName, double valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteLReal_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLReal_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a String to the PLC device.
        /// </summary>
        /// <param name="tagName">The name of the tag to write to</param>
        /// <param name="valueIn">The value to write to that tag</param>
        /// <exception cref="CIPErrorException">This exception is thrown if writing tag data to the PLC device fails.</exception>
        public void WriteString(string tagName, string valueIn)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteString_x64(m_plcHandle, tagName, valueIn);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteString_x86(m_plcHandle, tagName, valueIn);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data={valueIn}) with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 64-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of ints</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteLIntArray(string tagName, long[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                // The length is narrowed to uint and then widened to the native ulong parameter.
                rc = (CIPErrorCode)LI_WriteLIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                // The failure message lists every element joined by commas, so very large arrays
                // produce long messages.
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 64-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of int</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteLWordArray(string tagName, ulong[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteLWordArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLWordArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 32-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of ints</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteDIntArray(string tagName, int[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteDIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteDIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 32-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of uints</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteUDIntArray(string tagName, uint[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUDIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUDIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 16-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of shorts</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteIntArray(string tagName, short[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 16-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of ushorts</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteUIntArray(string tagName, ushort[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an 8-bit signed integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of sbytes</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteSIntArray(string tagName, sbyte[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteSIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteSIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write an 8-bit unsigned integer array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of bytes</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteUSIntArray(string tagName, byte[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteUSIntArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteUSIntArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a boolean array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of bools</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteBoolArray(string tagName, bool[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteBoolArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteBoolArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 32-bit floating-precision point array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of floats</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteRealArray(string tagName, float[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteRealArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteRealArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a 64-bit floating-precision point array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of doubles</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteLRealArray(string tagName, double[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                rc = (CIPErrorCode)LI_WriteLRealArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteLRealArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Write a string array.
        /// </summary>
        /// <param name="tagName">The tag name to write</param>
        /// <param name="data">Array of strings</param>
        /// <exception cref="CIPErrorException">This exception is thrown when the write fails.</exception>
        public void WriteStringArray(string tagName, string[] data)
        {
            CIPErrorCode rc = CIPErrorCode.UnknownError;

            if (Environment.Is64BitProcess)
            {
                // Each string is marshaled as an ANSI C string. Characters outside the ANSI code
                // page cannot be represented unchanged.
                rc = (CIPErrorCode)LI_WriteStringArray_x64(m_plcHandle, tagName, (uint)data.Length, data);
            }
            else
            {
                rc = (CIPErrorCode)LI_WriteStringArray_x86(m_plcHandle, tagName, (uint)data.Length, data);
            }

            if (rc != CIPErrorCode.Success)
            {
                throw new CIPErrorException(rc, $"Failed to write tag \"{tagName}\" (data=" + string.Join(",", data) + $") with PLC device at {IPAddress}");
            }
        }

        /// <summary>
        /// Convert a CIP type name to a System.Type.
        /// This is useful when filling in the CIP manager cache.
        /// </summary>
        /// <param name="dataType">The name of the type to convert</param>
        /// <returns>The System.Type corresponding to the type name</returns>
        /// <exception cref="Exception">This exception is thrown if an unknown CIP type is requested.</exception>
        public static Type GetCIPType(string dataType)
        {
            // Matching is case-insensitive, so "dint" and "DINT" give the same type.
            switch (dataType.ToUpper())
            {
                case "BOOL": return typeof(bool);
                case "USINT": return typeof(byte);
                case "SINT": return typeof(sbyte);
                case "UINT": return typeof(ushort);
                case "INT": return typeof(short);
                case "UDINT": return typeof(uint);
                case "DINT": return typeof(int);
                case "ULINT": return typeof(ulong);
                case "LINT": return typeof(long);
                case "LWORD": return typeof(ulong);
                case "REAL": return typeof(float);
                case "LREAL": return typeof(double);
                case "STRING": return typeof(string);
            }

            // Names outside the listed set throw.
            throw new Exception($"Invalid CIP data type: {dataType}");
        }

        /// <summary>
        /// Convert a System.Type to its corresponding CIP datatype name.
        /// This is useful when filling in the CIP manager cache.
        /// </summary>
        /// <param name="value">The value of the data from the caller</param>
        /// <param name="type">The System.Type of that data</param>
        /// <returns>The CIP name of that type, as a string</returns>
        /// <exception cref="Exception">This exception is thrown if an unknown CIP type name is requested.</exception>
        public static string CIPTypeToString(object value, Type type)
        {
            if (type == typeof(bool))
            {
                // Booleans are rendered as "True"/"False", not as 1/0.
                return (bool)value ? "True" : "False";
            }

            if (type == typeof(byte))
            {
                return ((byte)value).ToString();
            }

            if (type == typeof(sbyte))
            {
                return ((sbyte)value).ToString();
            }

            if (type == typeof(ushort))
            {
                return ((ushort)value).ToString();
            }

            if (type == typeof(short))
            {
                return ((short)value).ToString();
            }

            if (type == typeof(uint))
            {
                return ((uint)value).ToString();
            }

            if (type == typeof(int))
            {
                return ((int)value).ToString();
            }

            if (type == typeof(ulong))
            {
                return ((ulong)value).ToString();
            }

            if (type == typeof(long))
            {
                return ((long)value).ToString();
            }

            if (type == typeof(float))
            {
                // Fixed two decimals, so 3.14159f becomes "3.14" and 2.005 may round either way
                // because of binary representation. The decimal separator follows the current
                // culture.
                return ((float)value).ToString("0.00");
            }

            if (type == typeof(double))
            {
                return ((double)value).ToString("0.00");
            }

            if (type == typeof(string))
            {
                // A null value throws here.
                return value.ToString();
            }

            // Thrown for any type outside the supported scalar set, including array types.
            throw new Exception("Unknown CIP type for CIPTypeToString: \"" + type.FullName + "\"");
        }
    }
}
