/*
 * Kinds of option value. Option picks one from its prototype's '=' or ':'.
 */
namespace QuaroZo.Commons.Config
{
  public enum OptionValue
  {
    None,
    Required,
    Optional
  }
}
