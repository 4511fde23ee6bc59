/*
 * Lists fax interface kinds, with None first, so None is 0.
 */
namespace LandaRen.Core.Fax
{
    public enum FaxInterfaceTypes
    {
        None,
        FaxLogic,
        RightFax,
        XMedius,
        BisCom,
        RightFaxCloud,
        ConcordFax
    };
}
