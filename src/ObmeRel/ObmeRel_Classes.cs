/*
 * Wraps tools in the native vsClassLib.dll that work on camera images, each class owning one
 * native struct block taken from the CRT malloc. Most classes follow one cycle. The constructor
 * allocates the block and fills it through a vsCreate* call, then InitInputs copies the struct's
 * starting values into public fields. DoIt writes those fields back with CopyInputs, runs the
 * tool, and reads flags and results with CopyOutputs. CTemplate1D instead builds its template in
 * the constructor and adds SaveTemplate and LoadTemplate. Correlate1D searches with the native
 * template of the first CTemplate1D it is given, and Dispose hands each block to vsDispose and
 * then to free.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace ObmeRel
{
/// <summary>
/// Runs the native auto gain/offset tool. Set the public input fields, call DoIt, then read dGain,
/// dOffset and iResultFlags; any field changed between calls reaches the native struct only at the
/// next DoIt.
/// </summary>
public class AutoGainOffset : IDisposable
{
  /// <summary>
  /// The native entry points are private per class and typed on this class's struct pointer, so the
  /// same native name can be declared again in every class. Cdecl with ExactSpelling means the
  /// exported name must match exactly, with no A/W suffix lookup.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStAutoGainOffset* ptStruct ); // Native Call to vsErrorPrint    on VsStAutoGainOffset struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStAutoGainOffset* ptStruct ); // Native Call to vsErrorString   on VsStAutoGainOffset struct
  /// <summary>
  /// malloc and free both come from ucrtbase.dll, so the block from the constructor is released by
  /// the same CRT that allocated it. __acrt_iob_func returns that CRT's standard stream for an
  /// index.
  /// </summary>
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStAutoGainOffset* ptStruct ); // Native Call to vsDispose       on VsStAutoGainOffset struct
  /// <summary>
  /// The camera image handle crosses as a 64-bit long. The tool rect goes by pointer to a
  /// native-layout copy, and the last argument is the block the native side fills in.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateAutoGainOffset ( long oCamImage, VsStToolRect* ptToolRect, int iMaxInMSB, int lAllowedLowSaturate, int lAllowedHighSaturate, int yApply, VsStAutoGainOffset* ptStruct ); // Native Call to vsCreateAutoGainOffset
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsAutoGainOffset  ( VsStAutoGainOffset* ptStruct ); // Native Call to vsAutoGainOffset on VsStAutoGainOffset struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  /// <summary>
  /// Native struct owned by this wrapper from the constructor until Dispose. Every field access
  /// below dereferences it, so no member may be called after Dispose(true) sets it to null.
  /// </summary>
  unsafe VsStAutoGainOffset* ptAutoGainOffset;
  unsafe void* _oCamImage;

  /// <summary>
  /// Input mirror of the native struct. InitInputs fills these from the native defaults, and
  /// CopyInputs pushes them back before each run.
  /// </summary>
  public vbVsToolRect tToolRect;
  public int iMaxInMSB;
  public int lAllowedLowSaturate;
  public int lAllowedHighSaturate;
  /// <summary>
  /// These two are not constructor arguments; they start at whatever vsCreateAutoGainOffset stored
  /// and change only when assigned here.
  /// </summary>
  public byte bAvoidLow;
  public byte bAvoidHigh;
  public int yApply;
  /// <summary>
  /// Outputs, refreshed by CopyOutputs only when vsAutoGainOffset returns 0, so after a failed run
  /// they still hold the previous run's values.
  /// </summary>
  public double dGain;
  public double dOffset;
  /// <summary>
  /// Values are single bits, so the native field can carry several at once; for example 65536 + 8 =
  /// 65544 means both TOOL_CLIPPED_BY_IMAGE and IMAGE_TOO_SATURATED. The enum has no Flags
  /// attribute, so such a combination prints as its number; test bits with a mask instead of ==.
  /// </summary>
  public enum ResultFlags
  {
    AUTOGAIN_INVALID_CAM_IMAGE    = 1,
    AUTOGAIN_BAD_STRUCT           = 2,
    AUTOGAIN_TOOL_OUTSIDE_IMAGE   = 4,
    AUTOGAIN_IMAGE_TOO_SATURATED  = 8,
    AUTOGAIN_INVALID_SATURATION_THRESHOLD = 32,
    AUTOGAIN_ERROR_CREATING_HISTOGRAM     = 64,
    AUTOGAIN_ACQUIRE_FAILED               = 128,
    AUTOGAIN_HISTOGRAM_FAILED             = 256,
    AUTOGAIN_NO_LICENSE                   = 512,
    AUTOGAIN_TOOL_CLIPPED_BY_IMAGE        = 65536,
    OK                                    = 0
  };
  /// <summary>
  /// Copied from the native struct after each run. The constructor sets it to (ResultFlags)(-1),
  /// with all bits set, when creation fails.
  /// </summary>
  public ResultFlags iResultFlags;

  /// <summary>
  /// Allocates and creates the native struct, then loads its defaults into the public fields.
  /// Creation failure does not throw; it shows up only as iResultFlags == -1.
  /// </summary>
  public unsafe AutoGainOffset ( long oCamImage, vbVsToolRect tToolRect, int iMaxInMSB, int lAllowedLowSaturate, int lAllowedHighSaturate, int yApply )
  {
    // The block is written through as a VsStAutoGainOffset, so this fixed byte count must cover
    // that struct's full native size. The memory is uninitialised until vsCreateAutoGainOffset
    // fills it.
    ptAutoGainOffset = (VsStAutoGainOffset*) malloc ( 368 );
    _oCamImage = (void*) oCamImage;
    // The parameter shadows the field, so "this." is needed. The field's rect gets its two-element
    // center array before InitInputs passes it by ref to CopyTo.
    this.tToolRect.dCenter = new double[2];
    // rect is a stack local of an unmanaged struct, so &rect needs no fixed block and stays valid
    // for the duration of the create call.
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    int rc = vsCreateAutoGainOffset ( oCamImage, &rect, iMaxInMSB, lAllowedLowSaturate, lAllowedHighSaturate, yApply, ptAutoGainOffset );
    // Runs whether or not creation succeeded, so the public fields hold whatever the struct
    // contains at this point.
    InitInputs();
    // Any nonzero return, such as 2 or 7, becomes the single marker value -1, because the native
    // return code is not kept.
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Returns the native code unchanged; 0 means success. The order matters: inputs must reach the
  /// struct before the run, and results are read only after it.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsAutoGainOffset ( ptAutoGainOffset );
    // Maps rc to a 0/1 switch. For example, rc = 3 gives yOk = 0, so only the flags are refreshed.
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Reads the native values into the managed fields, the reverse of CopyInputs. The tool rect
  /// comes back through CopyTo into the field by ref.
  /// </summary>
  unsafe void InitInputs()
  {
    ptAutoGainOffset->tToolRect.CopyTo ( ref tToolRect );
    iMaxInMSB            = ptAutoGainOffset->iMaxInMSB;
    lAllowedLowSaturate  = ptAutoGainOffset->lAllowedLowSaturate;
    lAllowedHighSaturate = ptAutoGainOffset->lAllowedHighSaturate;
    bAvoidLow            = ptAutoGainOffset->bAvoidLow;
    bAvoidHigh           = ptAutoGainOffset->bAvoidHigh;
    yApply               = ptAutoGainOffset->yApply;
    // Keeps this wrapper reachable until here, so it cannot be collected while the struct it owns
    // is still being read.
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Overwrites every input member of the native struct from the managed fields. Any value changed
  /// directly on the struct is therefore replaced on the next DoIt.
  /// </summary>
  unsafe void CopyInputs()
  {
    // The managed rect is converted to its native layout on each call, so edits to
    // tToolRect.dCenter take effect at the next run.
    ptAutoGainOffset->tToolRect            = VsStToolRect.From ( tToolRect );
    ptAutoGainOffset->iMaxInMSB            = iMaxInMSB;
    ptAutoGainOffset->lAllowedLowSaturate  = lAllowedLowSaturate;
    ptAutoGainOffset->lAllowedHighSaturate = lAllowedHighSaturate;
    ptAutoGainOffset->bAvoidLow            = bAvoidLow;
    ptAutoGainOffset->bAvoidHigh           = bAvoidHigh;
    ptAutoGainOffset->yApply               = yApply;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// yOk guards the measurements: the flags are copied on every run, while dGain and dOffset change
  /// only on success.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptAutoGainOffset->iResultFlags;
    if ( yOk != 0 )
    {
      dGain   = ptAutoGainOffset->dGain;
      dOffset = ptAutoGainOffset->dOffset;
    }
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Prints the native error text for this struct to stderr.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptAutoGainOffset ); // Printing Error Message into stderr
    // Index 2 of the CRT stream table is stderr. Flushing it makes the native text appear at once,
    // before any later managed output.
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Converts the native char pointer with the ANSI code page. A null native pointer yields a null
  /// string; this code never frees the native text.
  /// </summary>
  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptAutoGainOffset )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// releaseAll true lets the native side release what it attached to the struct before the block
  /// itself is freed. false frees only the block.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      // vsDispose must come before free, because it still reads the struct.
      vsDispose ( ptAutoGainOffset );
      free ( ptAutoGainOffset );
      // Nulling the pointer makes later member calls pass null to the native side instead of freed
      // memory.
      ptAutoGainOffset = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      // Frees only the malloc block, without vsDispose, and leaves the pointer value in place.
      free ( ptAutoGainOffset );
      GC.KeepAlive(this);
    }
  }
  /// <summary>
  /// Routes both dispose paths to __dtor. Overrides receive true from Dispose().
  /// </summary>
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  /// <summary>
  /// SuppressFinalize tells the runtime that no finaliser run is needed once the native block has
  /// been released here.
  /// </summary>
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class AutoGainOffset
/// <summary>
/// Runs the native binary morphology tool from one bit plane of the input camera image into a bit
/// plane of the output image. Operation picks the operation, and BMORPH_USER uses a map supplied
/// through DefineBMorph.
/// </summary>
public class BMorph : IDisposable
{
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStBMorph* ptStruct ); // Native Call to vsErrorPrint    on VsStBMorph struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStBMorph* ptStruct ); // Native Call to vsErrorString   on VsStBMorph struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStBMorph* ptStruct ); // Native Call to vsDispose       on VsStBMorph struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateBMorph    ( long oInCamImage, int iInBitPlane, VsStToolRect* ptToolRect, int eOperation, long oOutCamImage, int iOutBitPlane, int yProtectBits, VsStBMorph* ptStruct ); // Native Call to vsCreateBMorph
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsBMorph          ( VsStBMorph* ptStruct ); // Native Call to vsBMorph        on VsStBMorph struct
  /// <summary>
  /// Takes a map index and a byte table; DefineBMorph passes null for the table when it has fewer
  /// than 512 bytes.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsDefineBMorph    ( VsStBMorph* ptStruct, int iMapIndex, byte* pbMap ); // Native Call to vsDefineBMorph on VsStBMorph struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  /// <summary>
  /// Native struct owned by this wrapper; the two image pointers below keep only the handles given
  /// to the constructor.
  /// </summary>
  unsafe VsStBMorph* ptBMorph;
  unsafe void* _oInCamImage;
  unsafe void* _oOutCamImage;

  public vbVsToolRect tToolRect;
  /// <summary>
  /// Created at declaration, because InitInputs writes indices 0 and 1 into it during construction.
  /// </summary>
  public double[] dOutCenter = new double[2];
  public int iInBitPlane;
  /// <summary>
  /// Values are sent to the native side as plain ints through the casts in the constructor and
  /// CopyInputs.
  /// </summary>
  public enum Operation
  {
    BMORPH_ERODE  = 0,
    BMORPH_DILATE = 1,
    BMORPH_BOUNDARY = 2,
    BMORPH_USER     = 3,
    Close           = 4   // dilate, then erode
  };
  public Operation eOperation;
  /// <summary>
  /// Updated by DefineBMorph only when the native define call returns 0, and sent back on each
  /// DoIt.
  /// </summary>
  public int iMapIndex;
  public int iOutBitPlane;
  public int yProtectBits;
  public DisplayMode eInDisplayMode;
  public DisplayMode eOutDisplayMode;
  /// <summary>
  /// Low values are error bits and values from 65536 upward are separate bits, so a result can
  /// combine them, for example 65536 + 4 = 65540.
  /// </summary>
  public enum ResultFlags
  {
    BMORPH_INVALID_CAM_IMAGE  = 1,
    BMORPH_INVALID_STRUCT     = 2,
    BMORPH_INVALID_BITPLANE   = 4,
    BMORPH_INVALID_OPERATION  = 8,
    BMORPH_INVALID_PROTECT    = 16,
    BMORPH_RECT_OUT_BOUND     = 32,
    BMORPH_ALLOC_FAILED       = 64,
    BMORPH_INVALID_ACQUISITION = 128,
    BMORPH_NO_LICENSE         = 256,
    BMORPH_RECT_CLIPPED       = 65536,
    BMORPH_BIG_CHANGE         = 131072,
    BMORPH_SMALL_CHANGE       = 262144,
    BMORPH_DEV_AU             = 0,
    BMORPH_DEV_AP             = 1,
    OK                        = 0
  };
  public ResultFlags iResultFlags;

  /// <summary>
  /// Follows the same allocate, create and read-defaults order as the other tools, with two image
  /// handles and two bit planes.
  /// </summary>
  public unsafe BMorph ( long oInCamImage, int iInBitPlane, vbVsToolRect tToolRect, Operation eOperation, long oOutCamImage, int iOutBitPlane, int yProtectBits )
  {
    ptBMorph = (VsStBMorph*) malloc ( 4360 );
    _oInCamImage = (void*) oInCamImage;
    _oOutCamImage = (void*) oOutCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    // The enum is cast to int to match the native parameter.
    int rc = vsCreateBMorph ( oInCamImage, iInBitPlane, &rect, (int) eOperation, oOutCamImage, iOutBitPlane, yProtectBits, ptBMorph );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsBMorph ( ptBMorph );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Installs a user map in the native struct. Returns the native code; iResultFlags is refreshed
  /// whether or not the call succeeded.
  /// </summary>
  public unsafe int DefineBMorph ( int iMapIndex, byte[] map )
  {
    int rc;
    // fixed on a null or empty array yields a null pointer, and any array shorter than 512 bytes
    // is also sent as null; for example, 511 bytes sends null and 512 sends the array. The array
    // is pinned only for the duration of this call.
    fixed ( byte* pMap = map )
      rc = vsDefineBMorph ( ptBMorph, iMapIndex, ( map != null && map.Length >= 512 ) ? pMap : null );
    // On failure the previously stored map index is kept.
    if ( rc == 0 )
      this.iMapIndex = iMapIndex;
    // Read straight from the struct, because this path does not go through CopyOutputs.
    iResultFlags = (ResultFlags) ptBMorph->iResultFlags;
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Reads the native defaults, including both output-center coordinates and the two display modes,
  /// into the public fields.
  /// </summary>
  unsafe void InitInputs()
  {
    ptBMorph->tToolRect.CopyTo ( ref tToolRect );
    dOutCenter[0]   = ptBMorph->dOutCenter[0];
    dOutCenter[1]   = ptBMorph->dOutCenter[1];
    iInBitPlane     = ptBMorph->iInBitPlane;
    eOperation      = (Operation) ptBMorph->eOperation;
    iMapIndex       = ptBMorph->iMapIndex;
    iOutBitPlane    = ptBMorph->iOutBitPlane;
    yProtectBits    = ptBMorph->yProtectBits;
    eInDisplayMode  = (DisplayMode) ptBMorph->eInDisplayMode;
    eOutDisplayMode = (DisplayMode) ptBMorph->eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Sends every input back, including iMapIndex, so a map index assigned by hand overrides the one
  /// DefineBMorph stored.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptBMorph->tToolRect       = VsStToolRect.From ( tToolRect );
    ptBMorph->dOutCenter[0]   = dOutCenter[0];
    ptBMorph->dOutCenter[1]   = dOutCenter[1];
    ptBMorph->iInBitPlane     = iInBitPlane;
    ptBMorph->eOperation      = (int) eOperation;
    ptBMorph->iMapIndex       = iMapIndex;
    ptBMorph->iOutBitPlane    = iOutBitPlane;
    ptBMorph->yProtectBits    = yProtectBits;
    ptBMorph->eInDisplayMode  = (int) eInDisplayMode;
    ptBMorph->eOutDisplayMode = (int) eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Only the result flags come back here; yOk does not change what is read.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptBMorph->iResultFlags;
    GC.KeepAlive(this);
  }

  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptBMorph ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptBMorph )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Same release order as the other tools: vsDispose, then free, then null on the managed path.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptBMorph );
      free ( ptBMorph );
      ptBMorph = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptBMorph );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class BMorph
/// <summary>
/// Runs the native boxcar tool from the input camera image inside the tool rect into the output
/// image. iKernelRadius is set only through its public field before DoIt.
/// </summary>
public class Boxcar : IDisposable
{
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStBoxcar* ptStruct ); // Native Call to vsErrorPrint    on VsStBoxcar struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStBoxcar* ptStruct ); // Native Call to vsErrorString   on VsStBoxcar struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStBoxcar* ptStruct ); // Native Call to vsDispose       on VsStBoxcar struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateBoxcar    ( long oInCamImage, VsStToolRect* ptToolRect, long oOutCamImage, VsStBoxcar* ptStruct ); // Native Call to vsCreateBoxcar
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsBoxcar          ( VsStBoxcar* ptStruct ); // Native Call to vsBoxcar        on VsStBoxcar struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  unsafe VsStBoxcar* ptBoxcar;
  unsafe void* _oInCamImage;
  unsafe void* _oOutCamImage;

  public vbVsToolRect tToolRect;
  public double[] dOutCenter = new double[2];
  /// <summary>
  /// Starts at the value vsCreateBoxcar stored, and is sent on each DoIt.
  /// </summary>
  public int iKernelRadius;
  public DisplayMode eInDisplayMode;
  public DisplayMode eOutDisplayMode;
  /// <summary>
  /// Bit values; for example, a clipped rect plus an allocation failure reads as 65536 + 16 =
  /// 65552.
  /// </summary>
  public enum ResultFlags
  {
    BOXCAR_INVALID_CAM_IMAGE  = 1,
    BOXCAR_INVALID_STRUCT     = 2,
    BOXCAR_INVALID_KERNEL_SIZE= 4,
    BOXCAR_RECT_OUT_BOUND     = 8,
    BOXCAR_ALLOC_FAILED       = 16,
    BOXCAR_INVALID_ACQUISITION = 32,
    BOXCAR_NO_LICENSE         = 64,
    BOXCAR_RECT_CLIPPED       = 65536,
    OK                        = 0
  };
  public ResultFlags iResultFlags;

  /// <summary>
  /// Has no kernel argument; the kernel radius comes from the native defaults until the field is
  /// changed.
  /// </summary>
  public unsafe Boxcar ( long oInCamImage, vbVsToolRect tToolRect, long oOutCamImage )
  {
    ptBoxcar = (VsStBoxcar*) malloc ( 144 );
    _oInCamImage = (void*) oInCamImage;
    _oOutCamImage = (void*) oOutCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    // The return code is checked only for zero or nonzero below.
    int rc = vsCreateBoxcar ( oInCamImage, &rect, oOutCamImage, ptBoxcar );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Same write, run and read order as the other tools; the return code passes through unchanged.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsBoxcar ( ptBoxcar );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Copies the defaults written by vsCreateBoxcar into the public fields.
  /// </summary>
  unsafe void InitInputs()
  {
    ptBoxcar->tToolRect.CopyTo ( ref tToolRect );
    dOutCenter[0]   = ptBoxcar->dOutCenter[0];
    dOutCenter[1]   = ptBoxcar->dOutCenter[1];
    iKernelRadius   = ptBoxcar->iKernelRadius;
    eInDisplayMode  = (DisplayMode) ptBoxcar->eInDisplayMode;
    eOutDisplayMode = (DisplayMode) ptBoxcar->eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Pushes all managed inputs, including the two output-center coordinates, into the native
  /// struct.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptBoxcar->tToolRect       = VsStToolRect.From ( tToolRect );
    ptBoxcar->dOutCenter[0]   = dOutCenter[0];
    ptBoxcar->dOutCenter[1]   = dOutCenter[1];
    ptBoxcar->iKernelRadius   = iKernelRadius;
    ptBoxcar->eInDisplayMode  = (int) eInDisplayMode;
    ptBoxcar->eOutDisplayMode = (int) eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Only the flags are read back.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptBoxcar->iResultFlags;
    GC.KeepAlive(this);
  }

  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptBoxcar ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptBoxcar )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Releases through vsDispose and free on the managed path, and through free alone on the other.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptBoxcar );
      free ( ptBoxcar );
      ptBoxcar = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptBoxcar );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class Boxcar
public partial class ClearGrip : IDisposable
{
  /// <summary>
  /// This wrapper's create call takes no tool rect; a byte mask and two vertical center positions
  /// define its work area instead.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStClearGrip* ptStruct ); // Native Call to vsErrorPrint    on VsStClearGrip struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStClearGrip* ptStruct ); // Native Call to vsErrorString   on VsStClearGrip struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStClearGrip* ptStruct ); // Native Call to vsDispose       on VsStClearGrip struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsClearGrip       ( VsStClearGrip* ptStruct );  // Native Call to vsClearGrip     on VsStClearGrip struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateClearGrip ( long oCamImage, byte* pbMask, int iMaskLen, double dLowCenterY, double dUpCenterY, VsStClearGrip* ptStruct ); // Native Call to vsCreateClearGrip
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  unsafe VsStClearGrip* ptClearGrip;
  unsafe void* _oCamImage;

  /// <summary>
  /// Input mirror filled from the native defaults, since the constructor sets none of these
  /// directly.
  /// </summary>
  public double dAngle;
  public double dCenterX;
  public double dCenterY;
  public int iEdgeThreshold;
  public DisplayMode eDisplayMode;
  public int yShowBox;
  public int iFootPrintShow;
  /// <summary>
  /// Stage codes, sent to the native side as ints through iShowStage.
  /// </summary>
  public enum ShowOptions
  {
    CLEARGRIP_DISPLAY_NONE          = 0,
    CLEARGRIP_DISPLAY_MASK          = 1,
    CLEARGRIP_DISPLAY_TRANSFORMED   = 2,
    CLEARGRIP_DISPLAY_EDGE_IMAGE    = 3,
    CLEARGRIP_DISPLAY_ANDED_IMAGE   = 4
  };
  /// <summary>
  /// Sent as int in CopyInputs and read back with a cast in InitInputs.
  /// </summary>
  public ShowOptions iShowStage;
  /// <summary>
  /// Outputs, updated only when vsClearGrip returns 0.
  /// </summary>
  public int iArea;
  public int iEdgeCount;
  /// <summary>
  /// Bit values such as 512 or 65536 can appear together in one result.
  /// </summary>
  public enum ResultFlags
  {
    CLEARGRIP_INVALID_CAM_IMAGE = 1,
    CLEARGRIP_EMPTY_RECT      = 2,
    CLEARGRIP_EMPTY_MASK      = 4,
    CLEARGRIP_RECT_OUT_BOUND  = 8,
    CLEARGRIP_NO_LICENSE      = 16,
    CLEARGRIP_ALLOC_FAILED    = 32,
    CLEARGRIP_SUBTOOL_FAILED  = 64,
    CLEARGRIP_WRITERECT_FAILED= 512,
    CLEARGRIP_RECT_CLIPPED    = 65536,
    OK                        = 0
  };
  public ResultFlags iResultFlags;
  /// <summary>
  /// mask may be null; it is then sent as a null pointer with length 0.
  /// </summary>
  public unsafe ClearGrip ( long oCamImage, byte[] mask, double dLowCenterY, double dUpCenterY )
  {
    ptClearGrip = (VsStClearGrip*) malloc ( 1312 );
    _oCamImage = (void*) oCamImage;
    int rc;
    // The array is pinned only for the create call. Whether the native side keeps the mask pointer
    // is not visible here, but the pin ends at the close of this statement.
    fixed ( byte* pMask = mask )
      rc = vsCreateClearGrip ( oCamImage, pMask, mask == null ? 0 : mask.Length, dLowCenterY, dUpCenterY, ptClearGrip );
    // Fields are loaded even when creation failed.
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Reads all eight inputs, casting the display mode and show stage from their int forms.
  /// </summary>
  unsafe void InitInputs()
  {
    dAngle         = ptClearGrip->dAngle;
    dCenterX       = ptClearGrip->dCenterX;
    dCenterY       = ptClearGrip->dCenterY;
    iEdgeThreshold = ptClearGrip->iEdgeThreshold;
    eDisplayMode   = (DisplayMode) ptClearGrip->eDisplayMode;
    yShowBox       = ptClearGrip->yShowBox;
    iFootPrintShow = ptClearGrip->iFootPrintShow;
    iShowStage     = (ShowOptions) ptClearGrip->iShowStage;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Writes all eight inputs back, casting the two enums to int.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptClearGrip->dAngle         = dAngle;
    ptClearGrip->dCenterX       = dCenterX;
    ptClearGrip->dCenterY       = dCenterY;
    ptClearGrip->iEdgeThreshold = iEdgeThreshold;
    ptClearGrip->eDisplayMode   = (int) eDisplayMode;
    ptClearGrip->yShowBox       = yShowBox;
    ptClearGrip->iFootPrintShow = iFootPrintShow;
    ptClearGrip->iShowStage     = (int) iShowStage;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// The area and edge count are refreshed only on success; for example, after rc = 1 they still
  /// hold the last good run's values.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptClearGrip->iResultFlags;
    if ( yOk != 0 )
    {
      iArea      = ptClearGrip->iArea;
      iEdgeCount = ptClearGrip->iEdgeCount;
    }
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Same cycle as the other tools, declared after its helpers.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsClearGrip ( ptClearGrip );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Prints the native error text for this struct and flushes stderr so the text appears at once.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptClearGrip ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Returns the native error text as an ANSI string.
  /// </summary>
  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptClearGrip )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Managed path: vsDispose, then free, then null.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptClearGrip );
      free ( ptClearGrip );
      ptClearGrip = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptClearGrip );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class ClearGrip
/// <summary>
/// Runs the native blob connectivity tool and then lets callers walk the blobs it found. Call DoIt
/// first. FindConnectivityBlob or FindConnectivityBlobAtLoc then selects a blob inside the native
/// environment, and the feature and border getters read from that selection.
/// </summary>
public class Connectivity : IDisposable
{
  /// <summary>
  /// Both find calls change the current blob held inside the native environment, so later feature
  /// reads depend on the order of these calls.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsFindConnectivityBlob    ( VsStConnectivityEnviron* ptEnv, int iRelation ); // Native Call to vsFindConnectivityBlob on VsStConnectivityEnviron struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsFindConnectivityBlobAtLoc ( VsStConnectivityEnviron* ptEnv, double dXLoc, double dYLoc ); // Native Call to vsFindConnectivityBlobAtLoc on VsStConnectivityEnviron struct
  /// <summary>
  /// Two getters split by result type: the double getter is for features marked (double) in
  /// Feature, and the long getter is for those marked (int).
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static double vsGetConnectivityDoubleFeature ( VsStConnectivityEnviron* ptEnv, int iFeature ); // Native Call to vsGetConnectivityDoubleFeature on VsStConnectivityEnviron struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsGetConnectivityLongFeature   ( VsStConnectivityEnviron* ptEnv, int iFeature ); // Native Call to vsGetConnectivityLongFeature on VsStConnectivityEnviron struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStConnectivityEnviron* ptStruct ); // Native Call to vsErrorPrint    on VsStConnectivityEnviron struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStConnectivityEnviron* ptStruct ); // Native Call to vsErrorString   on VsStConnectivityEnviron struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStConnectivityEnviron* ptStruct ); // Native Call to vsDispose       on VsStConnectivityEnviron struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateConnectivity ( long oCamImage, VsStToolRect* ptToolRect, int lMinArea, int iMaxBlobs, int iMaxActiveBlobs, int iMaxRunLengths, VsStConnectivityEnviron* ptStruct ); // Native Call to vsCreateConnectivity
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsConnectivity    ( VsStConnectivityEnviron* ptStruct ); // Native Call to vsConnectivity  on VsStConnectivityEnviron struct
  /// <summary>
  /// Fills a caller-owned byte buffer of iDataLen bytes for one image side, and writes two ints
  /// through piRange when that pointer is not null.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsGetConnectivityBlobImageBorder ( VsStConnectivityEnviron* ptEnv, int eSide, byte* pbData, int iDataLen, int* piRange ); // Native Call to vsGetConnectivityBlobImageBorder on VsStConnectivityEnviron struct
  /// <summary>
  /// Fills a caller-owned int array of chain moves up to iChainLen, and writes two doubles through
  /// pdStart when that pointer is not null.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsGetConnectivityBorderChain ( VsStConnectivityEnviron* ptEnv, int* piChain, int iChainLen, double* pdStart ); // Native Call to vsGetConnectivityBorderChain on VsStConnectivityEnviron struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  /// <summary>
  /// Native environment block owned by this wrapper; all blob queries read it.
  /// </summary>
  unsafe VsStConnectivityEnviron* ptConnEnv;
  unsafe void* _oCamImage;

  /// <summary>
  /// Option switches used as 0/1 values, sent to the native side on each DoIt.
  /// </summary>
  public int yFirstMoments;
  public int ySecondMoments;
  public int ySenseLineCount;
  public int yGrayscaleInput;
  public int yThreshold;
  public int yGPRLInput;
  /// <summary>
  /// Declared short to match the native field widths; a value outside the short range cannot be
  /// assigned without a cast.
  /// </summary>
  public short sBackground;
  public short sBitPlane;
  public short sEncoderPerLine;
  /// <summary>
  /// Threshold inputs, passed through unchanged; their meaning is decided by the native tool.
  /// </summary>
  public int lWhiteToBlack;
  public int lBlackToWhite;
  public vbVsToolRect tToolRect;
  public int lMinArea;
  public int lMaxArea;
  public int lMinHoleArea;
  public DisplayMode eDisplayMode;
  public int yDrawBoundingBox;
  public int yDrawCentroid;
  public int yDrawBestEllipse;
  public int yDrawBoundary;
  public int yDrawRadii;
  /// <summary>
  /// Bit values are written in hex; 0x10000 and above can be set together with the low error bits,
  /// for example 0x10000 | 0x0040 = 0x10040.
  /// </summary>
  public enum ResultFlags
  {
    CONN_INVALID_PARAMETER    = 0x0001, // An invalid parameter was supplied.
    CONN_INIT_ENV_FAILED      = 0x0002, // Call to create environment failed.
    CONN_ALLOC_ENV_FAILED     = 0x0004, // Allocation of environment failed.
    CONN_INVALID_ENV          = 0x0008, // The supplied environment is an invalid structure.
    CONN_INVALID_ENV_TO_RECYCLE  = 0x0010, // The supplied environment is an invalid structure.
    CONN_RECYCLE_FAILED       = 0x0020, // Recycling the supplied environment failed.
    CONN_NO_CURRENT_BLOB      = 0x0040, // There is no current blob.
    CONN_BLOB_SUPPLY_EXHAUSTED = 0x0080, // The supply of blob structures was exhausted.
    CONN_BLOB_TABLE_EXHAUSTED = 0x0100, // The table of currently examined blobs is full.
    CONN_RUN_LENGTHS_EXHAUSTED= 0x0200, // The supply of run lengths for a single blob was exhausted.
    CONN_INVALID_ACQUISITION  = 0x0400, // Grabbing the input image failed.
    CONN_NO_LICENSE           = 0x0800, // No License was found for the tool.
    CONN_TMP_SURF_CREATE_FAILED = 0x1000, // The tool failed to create the tmp surface.
    CONN_16BIT_MULTILEVEL     = 0x2000,
    CONN_TOOL_RECT_CLIPPED    = 0x10000,// The handle's tool rect was clipped.
    CONN_INVALID_BITPLANE     = 0x20000,// Invalid input bit plane.
    CONN_INVALID_BLACK_TO_WHITE = 0x40000,      // Invalid thershold.
    CONN_INVALID_WHITE_TO_BLACK = 0x80000,      // Invalid thershold.
    OK                        = 0x0000  // The Connectivity did not generate any errors or warnings.
  };
  public ResultFlags iResultFlags;
  /// <summary>
  /// Outputs, copied only after a DoIt that returned 0.
  /// </summary>
  public int yBlobDiscarded;
  public int iNumTopLevelBlobs;
  public int iNumTotalBlobs;
  /// <summary>
  /// Sent as int to vsGetConnectivityBlobImageBorder.
  /// </summary>
  public enum WhichSide
  {
    CONN_IMAGE_TOP             = 0,  // The Top Side of Image
    CONN_IMAGE_RIGHT           = 1,  // The right Side of Image
    CONN_IMAGE_BOTTOM          = 2,  // The Bottom Side of Image
    CONN_IMAGE_LEFT            = 3   // The Left Side of Image
  };
  /// <summary>
  /// The enum is int-backed, so a ChainDirections[] has the same 4-byte element layout as the
  /// native int array and can be pinned and cast to int*.
  /// </summary>
  public enum ChainDirections
  {
    CHAIN_MOVE_R = 1, // Move Right
    CHAIN_MOVE_D = 2, //     Down
    CHAIN_MOVE_L = 3, //     Left
    CHAIN_MOVE_U = 4, //     Up
    CHAIN_END = 0, // End
  };
  /// <summary>
  /// Codes are passed unchanged to the feature getters; use the getter that matches the (int) or
  /// (double) mark.
  /// </summary>
  public enum Feature
  {
    CONN_BLOB_INDEX    = 351000, // (int)
    CONN_CLIPPED_BY_BORDER  = 351001, // (int)
    CONN_COLOR        = 351002, // (int)
    CONN_WIDTH        = 352003, // (double)
    CONN_LENGTH       = 352004, // (double)
    CONN_X_PERIM      = 352005, // (double)
    CONN_Y_PERIM      = 352006, // (double)
    CONN_NUM_BND_SEGS = 351007, // (int)
    CONN_PERIM        = 352008, // (double)
    CONN_ROUNDNESS    = 352009, // (double)
    CONN_BLOB_AREA    = 352010, // (double)
    CONN_HOLE_COUNT   = 351011, // (int)
    CONN_HOLE_AREA    = 352012, // (double)
    CONN_X_MIN        = 352013, // (double)
    CONN_Y_MIN        = 352014, // (double)
    CONN_X_MAX        = 352015, // (double)
    CONN_Y_MAX        = 352016, // (double)
    CONN_BOX_AREA     = 352017, // (double)
    CONN_HAS_PARENT     = 351018, // (int)
    CONN_HAS_SIBLING    = 351019, // (int)
    CONN_X_CENTROID     = 352020, // (double)
    CONN_Y_CENTROID     = 352021, // (double)
    CONN_MAJ_AXIS_LEN   = 352022, // (double)
    CONN_MIN_AXIS_LEN   = 352023, // (double)
    CONN_MAJ_AXIS_ANG   = 352024, // (double)
    CONN_MIN_AXIS_ANG   = 352025, // (double)
    CONN_ECCENTRICITY   = 352026, // (double)
    CONN_MIN_RADIUS     = 352027, // (double)
    CONN_MAX_RADIUS     = 352028, // (double)
    CONN_MIN_RADIUS_ANG = 352029, // (double)
    CONN_MAX_RADIUS_ANG = 352030, // (double)
    CONN_RMS_RADIUS     = 352031, // (double)
    CONN_SUM_X        = 352032, // (double)
    CONN_SUM_Y        = 352033, // (double)
    CONN_SUM_XX       = 352034, // (double)
    CONN_SUM_YY       = 352035, // (double)
    CONN_SUM_XY       = 352036, // (double)

  };
  /// <summary>
  /// Negative values are passed as the native relation argument.
  /// </summary>
  public enum Relation
  {
    CONN_FIRST_BLOB = -1,
    CONN_NEXT_BLOB  = -2,
    CONN_CHILD_BLOB = -3,
    CONN_PARENT_BLOB  = -4
  };
  /// <summary>
  /// lMinArea is also a public field; the constructor value reaches native only through create, and
  /// InitInputs then reads back the stored value.
  /// </summary>
  public unsafe Connectivity ( long oCamImage, vbVsToolRect tToolRect, int lMinArea, int iMaxBlobs, int iMaxActiveBlobs, int iMaxRunLengths )
  {
    ptConnEnv = (VsStConnectivityEnviron*) malloc ( 240 );
    _oCamImage = (void*) oCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    int rc = vsCreateConnectivity ( oCamImage, &rect, lMinArea, iMaxBlobs, iMaxActiveBlobs, iMaxRunLengths, ptConnEnv );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Must run before any blob query, since the queries read the environment this call fills in.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsConnectivity ( ptConnEnv );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Returns the native code. A null or empty data array is sent as null with length 0, and range
  /// must hold at least 2 ints or it is sent as null.
  /// </summary>
  public unsafe int GetConnectivityBlobImageBorder(WhichSide eSide, byte[] data, int[] range)
  {
    int rc;
    // The two stacked fixed statements pin both arrays together for the one native call.
    fixed ( byte* pData = data )
    fixed ( int* pRange = range )
      rc = vsGetConnectivityBlobImageBorder ( ptConnEnv , (int) eSide, pData, data == null ? 0 : data.Length, ( range != null && range.Length >= 2 ) ? pRange : null );
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// chain receives moves up to its own length, and start must have at least 2 elements or it is
  /// sent as null.
  /// </summary>
  public unsafe int GetConnectivityBorderChain(ChainDirections[] chain, double[] start)
  {
    int rc;
    // The cast is valid because the enum's underlying type is int.
    fixed ( ChainDirections* pChain = chain )
    fixed ( double* pStart = start )
      rc = vsGetConnectivityBorderChain ( ptConnEnv , (int*) pChain, chain == null ? 0 : chain.Length, ( start != null && start.Length >= 2 ) ? pStart : null );
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Copies 21 native inputs, converting the tool rect with CopyTo in the middle of the sequence.
  /// </summary>
  unsafe void InitInputs()
  {
    yFirstMoments    = ptConnEnv->yFirstMoments;
    ySecondMoments   = ptConnEnv->ySecondMoments;
    ySenseLineCount  = ptConnEnv->ySenseLineCount;
    yGrayscaleInput  = ptConnEnv->yGrayscaleInput;
    yThreshold       = ptConnEnv->yThreshold;
    yGPRLInput       = ptConnEnv->yGPRLInput;
    sBackground      = ptConnEnv->sBackground;
    sBitPlane        = ptConnEnv->sBitPlane;
    sEncoderPerLine  = ptConnEnv->sEncoderPerLine;
    lWhiteToBlack    = ptConnEnv->lWhiteToBlack;
    lBlackToWhite    = ptConnEnv->lBlackToWhite;
    ptConnEnv->tToolRect.CopyTo ( ref tToolRect );
    lMinArea         = ptConnEnv->lMinArea;
    lMaxArea         = ptConnEnv->lMaxArea;
    lMinHoleArea     = ptConnEnv->lMinHoleArea;
    eDisplayMode     = (DisplayMode) ptConnEnv->eDisplayMode;
    yDrawBoundingBox = ptConnEnv->yDrawBoundingBox;
    yDrawCentroid    = ptConnEnv->yDrawCentroid;
    yDrawBestEllipse = ptConnEnv->yDrawBestEllipse;
    yDrawBoundary    = ptConnEnv->yDrawBoundary;
    yDrawRadii       = ptConnEnv->yDrawRadii;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Sends the same inputs back, including the tool rect, which is rebuilt from the managed copy on
  /// every call.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptConnEnv->yFirstMoments    = yFirstMoments;
    ptConnEnv->ySecondMoments   = ySecondMoments;
    ptConnEnv->ySenseLineCount  = ySenseLineCount;
    ptConnEnv->yGrayscaleInput  = yGrayscaleInput;
    ptConnEnv->yThreshold       = yThreshold;
    ptConnEnv->yGPRLInput       = yGPRLInput;
    ptConnEnv->sBackground      = sBackground;
    ptConnEnv->sBitPlane        = sBitPlane;
    ptConnEnv->sEncoderPerLine  = sEncoderPerLine;
    ptConnEnv->lWhiteToBlack    = lWhiteToBlack;
    ptConnEnv->lBlackToWhite    = lBlackToWhite;
    ptConnEnv->tToolRect        = VsStToolRect.From ( tToolRect );
    ptConnEnv->lMinArea         = lMinArea;
    ptConnEnv->lMaxArea         = lMaxArea;
    ptConnEnv->lMinHoleArea     = lMinHoleArea;
    ptConnEnv->eDisplayMode     = (int) eDisplayMode;
    ptConnEnv->yDrawBoundingBox = yDrawBoundingBox;
    ptConnEnv->yDrawCentroid    = yDrawCentroid;
    ptConnEnv->yDrawBestEllipse = yDrawBestEllipse;
    ptConnEnv->yDrawBoundary    = yDrawBoundary;
    ptConnEnv->yDrawRadii       = yDrawRadii;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// The blob counts and discard flag change only on success, so a failed run leaves the previous
  /// counts visible.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptConnEnv->iResultFlags;
    if ( yOk != 0 )
    {
      yBlobDiscarded    = ptConnEnv->yBlobDiscarded;
      iNumTopLevelBlobs = ptConnEnv->iNumTopLevelBlobs;
      iNumTotalBlobs    = ptConnEnv->iNumTotalBlobs;
    }
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Returns the native code; the chosen blob becomes the one the feature getters read.
  /// </summary>
  public unsafe int FindConnectivityBlob(Relation eRelation)
  {
    int rc = vsFindConnectivityBlob ( ptConnEnv , (int) eRelation);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Chooses the blob at an image location rather than by tree relation.
  /// </summary>
  public unsafe int FindConnectivityBlobAtLoc(double dXLoc, double dYLoc)
  {
    int rc = vsFindConnectivityBlobAtLoc ( ptConnEnv , dXLoc, dYLoc);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Returns the native double directly, with no separate status code.
  /// </summary>
  public unsafe double GetConnectivityDoubleFeature(Feature eFeature)
  {
    double rc = vsGetConnectivityDoubleFeature ( ptConnEnv , (int) eFeature);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Returns the native int directly; it is for features marked (int).
  /// </summary>
  public unsafe int GetConnectivityLongFeature(Feature eFeature)
  {
    int rc = vsGetConnectivityLongFeature ( ptConnEnv , (int) eFeature);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Native error text goes to stderr, which is then flushed.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptConnEnv ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Returns the native error text as an ANSI string.
  /// </summary>
  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptConnEnv )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Releases the environment: vsDispose, then free, then null on the managed path.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptConnEnv );
      free ( ptConnEnv );
      ptConnEnv = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptConnEnv );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class Connectivity
/// <summary>
/// Runs the native convolution tool from the input image into the output image. The kernel is
/// either a predefined filter picked by vbFilterType or a user kernel loaded with
/// DefineConvolveKernel and selected through iKernelIndex.
/// </summary>
public class Convolve : IDisposable
{
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStConvolve* ptStruct ); // Native Call to vsErrorPrint    on VsStConvolve struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStConvolve* ptStruct ); // Native Call to vsErrorString   on VsStConvolve struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStConvolve* ptStruct ); // Native Call to vsDispose       on VsStConvolve struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateConvolve  ( long oInCamImage, int iInMSB, VsStToolRect* ptToolRect, long oOutCamImage, VsStConvolve* ptStruct ); // Native Call to vsCreateConvolve
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsConvolve        ( VsStConvolve* ptStruct ); // Native Call to vsConvolve      on VsStConvolve struct
  /// <summary>
  /// The kernel arrives as iWidth × iHeight shorts, or as null when the managed array is too short.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsDefineConvolveKernel ( VsStConvolve* ptStruct, int iKernelIndex, int iWidth, int iHeight, short* psKernel ); // Native Call to vsDefineConvolveKernel on VsStConvolve struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  unsafe VsStConvolve* ptConvolve;
  unsafe void* _oInCamImage;
  unsafe void* _oOutCamImage;

  public vbVsToolRect tToolRect;
  public double[] dOutCenter = new double[2];
  /// <summary>
  /// Switch sent on each DoIt; read together with vbFilterType and iKernelIndex by the native tool.
  /// </summary>
  public int yPreDefinedKernel;
  /// <summary>
  /// Sent as int through the vbFilterType field.
  /// </summary>
  public enum FilterType
  {
    CONV_FILTER_NONE       = 0,
    CONV_FILTER_IDENTITY   = 1,
    CONV_FILTER_SHARP      = 2,
    CONV_FILTER_LOWPASS    = 3,
    CONV_FILTER_LAPLACIAN  = 4,
    CONV_FILTER_GAUSSIAN   = 5,
    CONV_FILTER_LAPLACIAN_GAUSSIAN = 6,
    CONV_FILTER_EDGE_H     = 7,
    CONV_FILTER_EDGE_V     = 8,
    CONV_FILTER_EDGE_DL    = 9,
    CONV_FILTER_EDGE_DR    = 10,
    CONV_FILTER_LOWPASS_H  = 11,
    CONV_FILTER_LOWPASS_V  = 12
  };
  public FilterType vbFilterType;
  public int iKernelRadius;
  /// <summary>
  /// Sent on each DoIt. Unlike BMorph, DefineConvolveKernel does not copy its index into this
  /// field, so set it by hand to use a defined kernel.
  /// </summary>
  public int iKernelIndex;
  /// <summary>
  /// Also a constructor argument; that value is stored by create and read back here by InitInputs.
  /// </summary>
  public int iInMSB;
  public int yAbsoluteValue;
  public int iOutMSB;
  /// <summary>
  /// Output scaling inputs, sent unchanged on each run.
  /// </summary>
  public int iOutShift;
  public DisplayMode eInDisplayMode;
  public DisplayMode eOutDisplayMode;
  /// <summary>
  /// Bit values that can combine, such as 65536 + 524288 = 589824.
  /// </summary>
  public enum ResultFlags
  {
    CONV_NO_AP                = 128,
    CONV_INVALID_CAM_IMAGE    = 1,
    CONV_INVALID_STRUCT       = 2,
    CONV_INVALID_MSB          = 4,
    CONV_INVALID_SHIFT_AMOUNT = 8,
    CONV_INVALID_KERNEL_SIZE  = 16,
    CONV_INVALID_KERNEL_INDEX = 32,
    CONV_RECT_OUT_BOUND       = 64,
    CONV_ALLOC_FAILED         = 128,
    CONV_INVALID_ACQUISITION  = 256,
    CONV_NO_LICENSE           = 512,
    CONV_RECT_CLIPPED         = 65536,
    CONV_BIG_CHANGE           = 131072,
    CONV_SMALL_CHANGE         = 262144,
    CONV_DATA_OVERFLOW        = 524288,
    CONV_COPY_REQUIRED        = 1048576,
    OK                        = 0
  };
  public ResultFlags iResultFlags;

  /// <summary>
  /// The input MSB goes to create directly, and the other settings come from native defaults.
  /// </summary>
  public unsafe Convolve ( long oInCamImage, int iInMSB, vbVsToolRect tToolRect, long oOutCamImage )
  {
    ptConvolve = (VsStConvolve*) malloc ( 1016 );
    _oInCamImage = (void*) oInCamImage;
    _oOutCamImage = (void*) oOutCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    int rc = vsCreateConvolve ( oInCamImage, iInMSB, &rect, oOutCamImage, ptConvolve );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Same write, run and read cycle as the other tools.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsConvolve ( ptConvolve );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Returns the native code; the flags are refreshed on success and on failure.
  /// </summary>
  public unsafe int DefineConvolveKernel ( int iKernelIndex, int iWidth, int iHeight, short[] kernel )
  {
    int rc;
    // The kernel must hold at least iWidth × iHeight shorts; for example, a 3×3 kernel needs 9, so
    // 8 elements are sent as null. A null array is also sent as null.
    fixed ( short* pKernel = kernel )
      rc = vsDefineConvolveKernel ( ptConvolve, iKernelIndex, iWidth, iHeight, ( kernel != null && kernel.Length >= iWidth * iHeight ) ? pKernel : null );
    // Read directly from the struct, because this path skips CopyOutputs.
    iResultFlags = (ResultFlags) ptConvolve->iResultFlags;
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Reads 13 native inputs, including both output-center coordinates.
  /// </summary>
  unsafe void InitInputs()
  {
    ptConvolve->tToolRect.CopyTo ( ref tToolRect );
    dOutCenter[0]     = ptConvolve->dOutCenter[0];
    dOutCenter[1]     = ptConvolve->dOutCenter[1];
    yPreDefinedKernel = ptConvolve->yPreDefinedKernel;
    vbFilterType      = (FilterType) ptConvolve->vbFilterType;
    iKernelRadius     = ptConvolve->iKernelRadius;
    iKernelIndex      = ptConvolve->iKernelIndex;
    iInMSB            = ptConvolve->iInMSB;
    yAbsoluteValue    = ptConvolve->yAbsoluteValue;
    iOutMSB           = ptConvolve->iOutMSB;
    iOutShift         = ptConvolve->iOutShift;
    eInDisplayMode    = (DisplayMode) ptConvolve->eInDisplayMode;
    eOutDisplayMode   = (DisplayMode) ptConvolve->eOutDisplayMode;
    GC.KeepAlive(this);
  }

  unsafe void CopyInputs()
  {
    ptConvolve->tToolRect         = VsStToolRect.From ( tToolRect );
    ptConvolve->dOutCenter[0]     = dOutCenter[0];
    ptConvolve->dOutCenter[1]     = dOutCenter[1];
    ptConvolve->yPreDefinedKernel = yPreDefinedKernel;
    ptConvolve->vbFilterType      = (int) vbFilterType;
    ptConvolve->iKernelRadius     = iKernelRadius;
    ptConvolve->iKernelIndex      = iKernelIndex;
    ptConvolve->iInMSB            = iInMSB;
    ptConvolve->yAbsoluteValue    = yAbsoluteValue;
    ptConvolve->iOutMSB           = iOutMSB;
    ptConvolve->iOutShift         = iOutShift;
    ptConvolve->eInDisplayMode    = (int) eInDisplayMode;
    ptConvolve->eOutDisplayMode   = (int) eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Only the flags come back from a run.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptConvolve->iResultFlags;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Prints the native error text and flushes stderr.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptConvolve ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptConvolve )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Managed path: vsDispose, then free, then null.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptConvolve );
      free ( ptConvolve );
      ptConvolve = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptConvolve );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class Convolve
/// <summary>
/// Runs the native copy tool from an input camera image to an output image, with zoom, mirror and
/// pyramid options set through public fields before DoIt.
/// </summary>
public class Copy : IDisposable
{
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( _VsStCopy* ptStruct ); // Native Call to vsErrorPrint    on _VsStCopy struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( _VsStCopy* ptStruct ); // Native Call to vsErrorString   on _VsStCopy struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( _VsStCopy* ptStruct ); // Native Call to vsDispose       on _VsStCopy struct
  /// <summary>
  /// yWorldSpace and yProtection go to create and are also read back as public fields afterwards.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateCopy      ( long oInCamImage, int yWorldSpace, VsStToolRect* ptToolRect, int yProtection, long oOutCamImage, _VsStCopy* ptStruct ); // Native Call to vsCreateCopy
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCopy            ( _VsStCopy* ptStruct ); // Native Call to vsCopy          on _VsStCopy struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  /// <summary>
  /// Native struct owned by this wrapper.
  /// </summary>
  unsafe _VsStCopy* ptCopy;
  unsafe void* _oInCamImage;
  unsafe void* _oOutCamImage;

  /// <summary>
  /// Sent on every DoIt, so changing it after construction overrides the create-time value.
  /// </summary>
  public int yWorldSpace;
  public vbVsToolRect tToolRect;
  public double[] dOutCenter = new double[2];
  public int iInMSB;
  public int iOutMSB;
  public int iBitDepth;
  public int yProtection;
  /// <summary>
  /// Zoom factors sent unchanged; rejected values show up as the invalid-zoom bit after the run.
  /// </summary>
  public double dXZoom;
  public double dYZoom;
  public int yPyramid;
  public int yMirrorH;
  public int yMirrorV;
  public DisplayMode eInDisplayMode;
  public DisplayMode eOutDisplayMode;
  /// <summary>
  /// Bit values; for example, an input clip together with an output clip reads as 131072 + 262144 =
  /// 393216.
  /// </summary>
  public enum ResultFlags
  {
    COPY_INVALID_CAM_IMAGE    = 1,
    COPY_ALLOC_FAILED         = 2,
    COPY_INVALID_OBJECT       = 4,
    COPY_INVALID_INPUT_MSB    = 8,
    COPY_INVALID_OUTPUT_MSB   = 16,
    COPY_INVALID_BIT_DEPTH    = 32,
    COPY_INVALID_PYRAMID      = 64,
    COPY_INVALID_PROTECTION   = 128,
    COPY_INVALID_INPUT_RECT   = 256,
    COPY_INVALID_OUTPUT_RECT  = 512,
    COPY_INVALID_ZOOM_FACTOR  = 1024,
    COPY_INVALID_ACQUISITION  = 2048,
    COPY_INPUT_RECT_CLIPPED   = 131072,
    COPY_OUTPUT_RECT_CLIPPED  = 262144,
    COPY_BIT_DEPTH_CLIPPED    = 524288,
    COPY_PIPE_REBUILT         = 1048576,
    OK                        = 0
  };
  public ResultFlags iResultFlags;

  /// <summary>
  /// Same allocate, create and read-defaults order as the other tools.
  /// </summary>
  public unsafe Copy ( long oInCamImage, int yWorldSpace, vbVsToolRect tToolRect, int yProtection, long oOutCamImage )
  {
    ptCopy = (_VsStCopy*) malloc ( 184 );
    _oInCamImage = (void*) oInCamImage;
    _oOutCamImage = (void*) oOutCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    // The return code only decides whether the -1 marker is set.
    int rc = vsCreateCopy ( oInCamImage, yWorldSpace, &rect, yProtection, oOutCamImage, ptCopy );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Same cycle as the other tools; the return code passes through.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsCopy ( ptCopy );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Reads all 15 inputs, with the tool rect converted by CopyTo.
  /// </summary>
  unsafe void InitInputs()
  {
    yWorldSpace     = ptCopy->yWorldSpace;
    ptCopy->tToolRect.CopyTo ( ref tToolRect );
    dOutCenter[0]   = ptCopy->dOutCenter[0];
    dOutCenter[1]   = ptCopy->dOutCenter[1];
    iInMSB          = ptCopy->iInMSB;
    iOutMSB         = ptCopy->iOutMSB;
    iBitDepth       = ptCopy->iBitDepth;
    yProtection     = ptCopy->yProtection;
    dXZoom          = ptCopy->dXZoom;
    dYZoom          = ptCopy->dYZoom;
    yPyramid        = ptCopy->yPyramid;
    yMirrorH        = ptCopy->yMirrorH;
    yMirrorV        = ptCopy->yMirrorV;
    eInDisplayMode  = (DisplayMode) ptCopy->eInDisplayMode;
    eOutDisplayMode = (DisplayMode) ptCopy->eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Writes all inputs back in the same order InitInputs reads them.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptCopy->yWorldSpace     = yWorldSpace;
    ptCopy->tToolRect       = VsStToolRect.From ( tToolRect );
    ptCopy->dOutCenter[0]   = dOutCenter[0];
    ptCopy->dOutCenter[1]   = dOutCenter[1];
    ptCopy->iInMSB          = iInMSB;
    ptCopy->iOutMSB         = iOutMSB;
    ptCopy->iBitDepth       = iBitDepth;
    ptCopy->yProtection     = yProtection;
    ptCopy->dXZoom          = dXZoom;
    ptCopy->dYZoom          = dYZoom;
    ptCopy->yPyramid        = yPyramid;
    ptCopy->yMirrorH        = yMirrorH;
    ptCopy->yMirrorV        = yMirrorV;
    ptCopy->eInDisplayMode  = (int) eInDisplayMode;
    ptCopy->eOutDisplayMode = (int) eOutDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Only the flags come back.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptCopy->iResultFlags;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Prints the native error text and flushes stderr.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptCopy ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptCopy )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Managed path: vsDispose, then free, then null.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptCopy );
      free ( ptCopy );
      ptCopy = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptCopy );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class Copy
public partial class CTemplate1D : IDisposable
{
  /// <summary>
  /// Entry points for a 1D template: create it from an image, save it to a file, or load it from a
  /// file into the same struct.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStCTemplate* ptStruct ); // Native Call to vsErrorPrint    on VsStCTemplate struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStCTemplate* ptStruct ); // Native Call to vsErrorString   on VsStCTemplate struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStCTemplate* ptStruct ); // Native Call to vsDispose       on VsStCTemplate struct
  /// <summary>
  /// The file name crosses as a NUL-terminated ANSI byte string.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsSaveTemplate    ( VsStCTemplate* ptStruct, sbyte* pcFileName ); // Native Call to vsSaveTemplate  on VsStCTemplate struct
  /// <summary>
  /// The load call takes a handle and three integer arguments in addition to the file name and
  /// reuse switch.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsLoadTemplate    ( long lHandle, sbyte* pcFileName, int iArg2, int iArg3, int iArg4, int yReUseTemplate, VsStCTemplate* ptStruct ); // Native Call to vsLoadTemplate  on VsStCTemplate struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreate1DTemplate ( long oCamImage, VsStToolRect* ptToolRect, int iDepth, int iFlags, VsStCTemplate* ptStruct ); // Native Call to vsCreate1DTemplate
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  unsafe void* _oCamImage;
  /// <summary>
  /// Public so Correlate1D can pass this block to its own create call. That block is freed by this
  /// object's Dispose, so this object must outlive any Correlate1D built from it.
  /// </summary>
  public unsafe VsStCTemplate* pt1DTemplate;

  public vbVsToolRect tToolRect;
  public int iDepth;
  /// <summary>
  /// A one-element array holding the template size read from the native struct.
  /// </summary>
  public int[] iTemplateSizeInPixels = new int[1];
  /// <summary>
  /// Names sharing a value, such as CTEMPLATE_SURF_MAP_FAILED and CTEMPLATE1D_SURF_MAP_FAILED, are
  /// aliases, so testing either one checks the same bit.
  /// </summary>
  public enum ResultFlags
  {
    CTEMPLATE1D_INVALID_CAM_IMAGE     = 1,
    CTEMPLATE1D_INVALID_DEPTH         = 4,
    CTEMPLATE1D_INVALID_ACQUISITION   = 256,
    CTEMPLATE1D_OFF_AXIS_ANGLE        = 65536,
    CTEMPLATE1D_TOOL_OUTSIDE_IMAGE    = 8,
    CTEMPLATE1D_ALLOC_FAILED          = 2,
    CTEMPLATE1D_UNIFORM_TEMPLATE      = 16,
    CORRELATE_TEMPLATE_TOO_SMALL      = 64,
#pragma warning disable
    CORRELATE1D_TEMPLATE_TOO_SMALL    = 64,
#pragma warning restore
    CTEMPLATE_SURF_MAP_FAILED         = 32768,
    CTEMPLATE1D_SURF_MAP_FAILED       = 32768,
    CTEMPLATE_TOO_MANY_DONT_CARES     = 4096,
    CTEMPLATE1D_TOO_MANY_DONT_CARES   = 4096,
    CTEMPLATE1D_TOOL_CLIPPED_BY_IMAGE = 131072,
    CTEMPLATE1D_INVALID_TEMPLATE      = 512,
    CTEMPLATE1D_OPEN_FAILED           = 1024,
    CTEMPLATE1D_IO_FAILED             = 2048,
    CTEMPLATE1D_DELETE_FAILED         = 16384,
    CTEMPLATE1D_INVALID_TEMPLATE_FILE = 8192,
    OK                                    = 0
  };
  /// <summary>
  /// Unlike the other tools, this is read from the struct by InitInputs, after construction and
  /// after each LoadTemplate.
  /// </summary>
  public ResultFlags iResultFlags;
  // Training happens at construction: iResultFlags then tells how it went (e.g. CTEMPLATE1D_UNIFORM_TEMPLATE).
  public unsafe CTemplate1D ( long oCamImage, vbVsToolRect tToolRect, int iDepth, int iFlags )
  {
    // Same fixed-size allocation as the other tools.
    pt1DTemplate = (VsStCTemplate*) malloc ( 208 );
    _oCamImage = (void*) oCamImage;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    // The return value is discarded; success or failure is seen only through iResultFlags, which
    // InitInputs reads next.
    vsCreate1DTemplate ( oCamImage, &rect, iDepth, iFlags, pt1DTemplate );
    // Loads the rect, depth, size and flags that the create call left in the struct.
    InitInputs();
  }

  /// <summary>
  /// Also reads iResultFlags, because this class has no DoIt or CopyOutputs.
  /// </summary>
  unsafe void InitInputs()
  {
    pt1DTemplate->tToolRect.CopyTo ( ref tToolRect );
    iDepth                   = pt1DTemplate->iDepth;
    iTemplateSizeInPixels[0] = pt1DTemplate->iTemplateSizeInPixels;
    iResultFlags             = (ResultFlags) pt1DTemplate->iResultFlags;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Only the rect and depth are written back; the size and flags are read-only from the managed
  /// side.
  /// </summary>
  unsafe void CopyInputs()
  {
    pt1DTemplate->tToolRect = VsStToolRect.From ( tToolRect );
    pt1DTemplate->iDepth    = iDepth;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Pushes the current rect and depth, then saves. The return code is the native one.
  /// </summary>
  public unsafe int SaveTemplate(string pcFileName)
  {
    // Allocates an unmanaged ANSI copy of the name; a null name gives a null pointer.
    sbyte* pcpFileName = (sbyte*) Marshal.StringToHGlobalAnsi(pcFileName);
    CopyInputs();
    int rc = vsSaveTemplate ( pt1DTemplate , pcpFileName);
    // Freed only after the native call has returned, since the native side reads the buffer during
    // the call.
    Marshal.FreeHGlobal((IntPtr)pcpFileName);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Loads a template file into the existing struct. InitInputs afterwards refreshes every field,
  /// including the flags, whatever the return code.
  /// </summary>
  public unsafe int LoadTemplate(string pcFileName, int yReUseTemplate)
  {
    sbyte* pcpFileName = (sbyte*) Marshal.StringToHGlobalAnsi(pcFileName);
    int reuse;
// Normalises the switch to 0 or 1; for example, 5 becomes 1.
if(yReUseTemplate == 0){
reuse = 0;
} else {
reuse = 1;
}
    // The handle and the three integer arguments are fixed here; only the file name and reuse
    // switch come from the caller.
    int rc = vsLoadTemplate ( 0 , pcpFileName, 1, 0, 0, reuse, pt1DTemplate );
    InitInputs();
    Marshal.FreeHGlobal((IntPtr)pcpFileName);
    GC.KeepAlive(this);
    return rc;
  }

  /// <summary>
  /// Prints the native error text and flushes stderr.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( pt1DTemplate ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( pt1DTemplate )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Freeing this block invalidates the pointer any Correlate1D took from pt1DTemplate.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( pt1DTemplate );
      free ( pt1DTemplate );
      pt1DTemplate = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( pt1DTemplate );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class CTemplate1D
/// <summary>
/// Searches the tool rect of a camera image for a 1D template, returning up to iMaxResultPoints
/// matches. Each match carries a location, score, gain and offset, and the match list is rebuilt
/// after every successful DoIt.
/// </summary>
public class Correlate1D : IDisposable
{
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsErrorPrint      ( VsStCorrelate* ptStruct ); // Native Call to vsErrorPrint    on VsStCorrelate struct
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static sbyte*  vsErrorString     ( VsStCorrelate* ptStruct ); // Native Call to vsErrorString   on VsStCorrelate struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static int fflush          ( void* stream );         // CRT Call to fflush
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  unsafe extern static void* __acrt_iob_func ( uint index );        // CRT Call to __acrt_iob_func
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void free            ( void* memblock );     // CRT Call to free
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void vsDispose         ( VsStCorrelate* ptStruct ); // Native Call to vsDispose       on VsStCorrelate struct
  /// <summary>
  /// The template is passed as a raw pointer to another wrapper's native block.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCreateCorrelate ( long oCamImage, VsStToolRect* ptToolRect, VsStCTemplate* ptTemplate, VsStCorrelate* ptStruct ); // Native Call to vsCreateCorrelate
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static int  vsCorrelate       ( VsStCorrelate* ptStruct ); // Native Call to vsCorrelate     on VsStCorrelate struct
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  private unsafe extern static void* malloc          ( ulong size );          // CRT Call to malloc

  unsafe void* _oCamImage;
  unsafe VsStCorrelate* ptCorrelate;
  /// <summary>
  /// Borrowed from a CTemplate1D, and never freed by this class.
  /// </summary>
  unsafe VsStCTemplate* pt1DTemplate;
  public vbVsToolRect tToolRect;
  public int iDepth;
  /// <summary>
  /// Also decides the length of ptCPoint, which is built from the struct's value after each
  /// successful run.
  /// </summary>
  public int iMaxResultPoints;
  public double dLoResMinScore;
  public double dHiResMinScore;
  public int ySortResultPoints;
  /// <summary>
  /// Sent unchanged to the native search.
  /// </summary>
  public double dTimeout;
  /// <summary>
  /// Kept as a plain int here rather than DisplayMode, and passed through without a cast.
  /// </summary>
  public int eDisplayMode;
  public int iNumResultPoints;
  /// <summary>
  /// Managed copy of one native match; dLoc holds the two coordinates.
  /// </summary>
  public struct StCPoint
  {
    public double[] dLoc;
    public double dScore;
    public double dImageGain;
    public double dImageOffset;
  }
  /// <summary>
  /// Replaced by a new array on each successful DoIt, so an array a caller held from an earlier run
  /// keeps its old values.
  /// </summary>
  public StCPoint[] ptCPoint;
  public double dRecogTime;
  public int iMaximumScores;
  public int iBuiltDepth;
  /// <summary>
  /// Pairs with and without the 1D prefix share values and are aliases for the same bit.
  /// </summary>
  public enum ResultFlags
  {
    CORRELATE1D_INVALID_CAM_IMAGE     = 1, // Cam image pixel type
    CORRELATE1D_INVALID_TEMPLATE      = 2, // There is no built template outstanding
    CORRELATE1D_INVALID_DEPTH         = 256,
    CORRELATE1D_TOOL_OUTSIDE_IMAGE    = 1024, // Search window is outside the camera image
    CORRELATE1D_ALLOC_FAILED          = 4,
    CORRELATE_EXTERNAL_DATA_LEN_MISMATCH = 32768,
#pragma warning disable
    CORRELATE1D_EXTERNAL_DATA_LEN_MISMATCH  = 32768,
#pragma warning restore
    CORRELATE_DONT_CARE_NOT_ALLOWED   = 4096, // Template does not allow don't care pixels
#pragma warning disable
    CORRELATE1D_DONT_CARE_NOT_ALLOWED = 4096,
#pragma warning restore
    CORRELATE1D_OFF_AXIS_ANGLE        = 131072, // Search window has an off-axis angle
#pragma warning disable
    CORRELATE1D_TOOL_CLIPPED_BY_IMAGE = 131072,
#pragma warning restore
    CORRELATE1D_INVALID_OBJECT        = 32,
    CORRELATE_SEARCH_TOO_SMALL        = 1024, // Search window length smaller than built template length
#pragma warning disable
    CORRELATE1D_SEARCH_TOO_SMALL      = 1024,
#pragma warning restore
    CORRELATE_NO_SUBPIXEL             = 512, // Result point could not be subpixeled
#pragma warning disable
    CORRELATE1D_NO_SUBPIXEL           = 512,
#pragma warning restore
    CORRELATE_UNIFORM_TEMPLATE        = 16, // Template to build is uniform
#pragma warning disable
    CORRELATE1D_UNIFORM_TEMPLATE      = 16,
#pragma warning restore
    CORRELATE_SURF_MAP_FAILED             = 128, // Could not map the image surface
#pragma warning disable
    CORRELATE1D_SURF_MAP_FAILED           = 128,
#pragma warning restore
    CORRELATE1D_INVALID_ACQUISITION       = 8192, // Cam Image has not been acquired
    OK                                    = 0
  };
  public ResultFlags iResultFlags;

  /// <summary>
  /// Only templates[0] is used. A null or empty array, or a null first entry, sends a null template
  /// pointer to the create call.
  /// </summary>
  public unsafe Correlate1D ( long oCamImage, vbVsToolRect tToolRect, CTemplate1D[] templates )
  {
    ptCorrelate = (VsStCorrelate*) malloc ( 216 );
    _oCamImage = (void*) oCamImage;
    pt1DTemplate = ( templates != null && templates.Length > 0 && templates[0] != null ) ? templates[0].pt1DTemplate : null;
    this.tToolRect.dCenter = new double[2];
    VsStToolRect rect = VsStToolRect.From ( tToolRect );
    // The template pointer is stored in the struct by create, so the source CTemplate1D must stay
    // undisposed while this object runs.
    int rc = vsCreateCorrelate ( oCamImage, &rect, pt1DTemplate, ptCorrelate );
    InitInputs();
    if ( rc != 0 )
      iResultFlags = (ResultFlags)(-1);
  }

  /// <summary>
  /// Same write, run and read cycle as the other tools.
  /// </summary>
  public unsafe int DoIt()
  {
    CopyInputs();
    int rc = vsCorrelate ( ptCorrelate );
    CopyOutputs ( ( rc == 0 ) ? 1 : 0 );
    return rc;
  }

  /// <summary>
  /// Reads eight search inputs from the native defaults.
  /// </summary>
  unsafe void InitInputs()
  {
    ptCorrelate->tToolRect.CopyTo ( ref tToolRect );
    iDepth            = ptCorrelate->iDepth;
    iMaxResultPoints  = ptCorrelate->iMaxResultPoints;
    dLoResMinScore    = ptCorrelate->dLoResMinScore;
    dHiResMinScore    = ptCorrelate->dHiResMinScore;
    ySortResultPoints = ptCorrelate->ySortResultPoints;
    dTimeout          = ptCorrelate->dTimeout;
    eDisplayMode      = ptCorrelate->eDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Sends the same eight inputs back, including iMaxResultPoints, before each search.
  /// </summary>
  unsafe void CopyInputs()
  {
    ptCorrelate->tToolRect         = VsStToolRect.From ( tToolRect );
    ptCorrelate->iDepth            = iDepth;
    ptCorrelate->iMaxResultPoints  = iMaxResultPoints;
    ptCorrelate->dLoResMinScore    = dLoResMinScore;
    ptCorrelate->dHiResMinScore    = dHiResMinScore;
    ptCorrelate->ySortResultPoints = ySortResultPoints;
    ptCorrelate->dTimeout          = dTimeout;
    ptCorrelate->eDisplayMode      = eDisplayMode;
    GC.KeepAlive(this);
  }

  /// <summary>
  /// On success it rebuilds the match array; on failure only the flags change.
  /// </summary>
  unsafe void CopyOutputs ( int yOk )
  {
    iResultFlags = (ResultFlags) ptCorrelate->iResultFlags;
    if ( yOk != 0 )
    {
      iNumResultPoints = ptCorrelate->iNumResultPoints;
      dRecogTime       = ptCorrelate->dRecogTime;
      iMaximumScores   = ptCorrelate->iMaximumScores;
      iBuiltDepth      = ptCorrelate->iBuiltDepth;
      // At least one element is always allocated. For example, iMaxResultPoints = 4 gives 4
      // entries, and 0 gives 1.
      ptCPoint = new StCPoint [ Math.Max ( 1, ptCorrelate->iMaxResultPoints ) ];
      for ( int i = 0; i < ptCPoint.Length; i++ )
      {
        // Every entry gets a fresh dLoc, so unused entries read as (0,0) with zero score rather
        // than null.
        ptCPoint[i].dLoc = new double[2];
        // Entries past the match count stay zero; for example, with 4 slots and 2 matches, entries
        // 2 and 3 are empty.
        if ( i >= iNumResultPoints )
          continue;
        // Pointer arithmetic steps by the native VsStCPoint size through the array the native side
        // owns.
        VsStCPoint* p = ptCorrelate->ptCPoint + i;
        ptCPoint[i].dLoc[0]      = p->dLoc[0];
        ptCPoint[i].dLoc[1]      = p->dLoc[1];
        ptCPoint[i].dScore       = p->dScore;
        ptCPoint[i].dImageGain   = p->dImageGain;
        ptCPoint[i].dImageOffset = p->dImageOffset;
      }
    }
    GC.KeepAlive(this);
  }

  /// <summary>
  /// Prints the native error text and flushes stderr.
  /// </summary>
  public unsafe void ErrorPrint() {
    vsErrorPrint ( ptCorrelate ); // Printing Error Message into stderr
    fflush ( __acrt_iob_func (2));
    GC.KeepAlive(this);
  }

  public unsafe string ErrorString() {
    string result = Marshal.PtrToStringAnsi((IntPtr)vsErrorString ( ptCorrelate )); // Getting Error Message in a String
    GC.KeepAlive(this);
    return result;
  }

  /// <summary>
  /// Releases only the correlate struct; the borrowed template block is left for its own
  /// CTemplate1D to free.
  /// </summary>
  unsafe void __dtor ( bool releaseAll )
  {
    if (releaseAll)
    { // Managed & Unmanaged
      vsDispose ( ptCorrelate );
      free ( ptCorrelate );
      ptCorrelate = null;
      GC.KeepAlive(this);
    }
    else
    { // Unmanaged only
      free ( ptCorrelate );
      GC.KeepAlive(this);
    }
  }
  [HandleProcessCorruptedStateExceptions] // Let native (unmanaged) exception fall through to managed code
  protected virtual void Dispose( bool disposing ) { __dtor(disposing); }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

} // End Class Correlate1D
}
