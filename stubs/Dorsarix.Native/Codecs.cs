// Stand-in declarations for the image codec libraries that the native half of 004_Dorsarix names
// (libpng, libjpeg, lodepng and its zlib). Opaque: only code that no job reaches uses them.
internal struct png_struct_def { }
internal struct png_info_def { }
internal struct jpeg_decompress_struct { }
internal struct jpeg_error_mgr { }
internal enum LodePNGColorType { LCT_GREY = 0, LCT_RGB = 2, LCT_PALETTE = 3, LCT_GREY_ALPHA = 4, LCT_RGBA = 6 }
internal struct LodePNGColorMode { }
internal struct LodePNGInfo { }
internal struct LodePNGDecompressSettings { }
internal struct LodePNGCompressSettings { }
internal struct HuffmanTree { }
internal struct ColorTree { }
internal struct ucvector { }

namespace lodepng { internal struct State { } }

namespace j
{
    namespace __l2 { internal static class Zlib { internal struct HuffmanTree { } } }
    namespace __l5 { internal struct PNG { internal struct Info { } } }
}
internal struct LodePNGState { }
