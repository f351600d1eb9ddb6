using System;

namespace crashreporting.jetbrains.annotations
{
  /// <summary>
  /// This attribute is intended to mark publicly available API and it should be
  /// excluded from the code analysis. No warnings about unused symbols will be
  /// produced on declarations marked by this attribute.
  /// </summary>
  [MeansImplicitUse]
  public sealed class PublicAPIAttribute : Attribute
  {
    /// <summary>
    /// Both constructors are empty; the optional comment text is not kept in any property.
    /// </summary>
    public PublicAPIAttribute()
    {
    }

    public PublicAPIAttribute(string comment)
    {
    }
  }
}
