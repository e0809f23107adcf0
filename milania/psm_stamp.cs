/// <summary>
/// Empty class with only a public parameterless constructor and no state.
/// </summary>
class psm_stamp
{
    public psm_stamp() { }

}
