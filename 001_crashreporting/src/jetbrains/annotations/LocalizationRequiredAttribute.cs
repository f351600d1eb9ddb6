using System;

namespace crashreporting.jetbrains.annotations
{
  /// <summary>
  /// Indicates that value of the marked type (or its derivatives) 
  /// should be localized and stored in the resources bundle.
  /// </summary>
  /// <example>
  /// This attribute prompts the IDE to extract hard-coded string to resources bundle.
  /// <code> [Localizable(false)]
  /// [LocalizationRequired]
  /// public class Foo
  /// {
  ///   private string str = "my string"; // Warning: Should be localized
  /// }
  /// </code>
  /// </example>
  [AttributeUsage(AttributeTargets.All, AllowMultiple = false, Inherited = true)]
  public sealed class LocalizationRequiredAttribute : Attribute
  {
    /// <summary>
    /// The parameterless form means localization is required.
    /// </summary>
    public LocalizationRequiredAttribute() : this(true)
    {
    }

    public LocalizationRequiredAttribute(bool required)
    {
      Required = required;
    }

    /// <summary>
    /// Read by analysis tools rather than by this program's code, hence the implicit-use mark.
    /// </summary>
    [UsedImplicitly]
    public bool Required { get; private set; }

    /// <summary>
    /// Two instances are equal exactly when their Required flags match.
    /// </summary>
    public override bool Equals(object obj)
    {
      var attribute = obj as LocalizationRequiredAttribute;
      return attribute != null && attribute.Required == Required;
    }

    public override int GetHashCode()
    {
      return base.GetHashCode();
    }
  }
}
