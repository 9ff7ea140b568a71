Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The six grammatical cases of Russian, in the order of the declension library's Падеж, under
    ''' every name the files give them (the same value under each name of one case).
    ''' </summary>
    Public Enum Padezh
        Именительный = 0
        Родительный = 1
        Дательный = 2
        Винительный = 3
        Творительный = 4
        Предложный = 5

        Именительный_падеж = Именительный
        Nominative = Именительный
        Nomin = Именительный
        im = Именительный
        Imen = Именительный
        Imenitelny = Именительный
        Imenitelanyi = Именительный
        Imeniltelniy = Именительный
        Immenitelniy = Именительный
        padIm = Именительный

        Родительный_падеж = Родительный
        Р = Родительный
        Genitive = Родительный
        Genetiv = Родительный
        Rod = Родительный
        Rodit = Родительный
        Roditelny = Родительный
        Roditelanyi = Родительный
        rp = Родительный
        padRod = Родительный

        Dative = Дательный
        Dativ = Дательный
        Datelny = Дательный
        Datelniy = Дательный
        Ditel = Дательный
        padDat = Дательный
        ' "Требований по ... очереди": the case after "по".
        A = Дательный

        ' "кого? что?"
        То_Что = Винительный
        Accusative = Винительный
        VP = Винительный
        padVin = Винительный

        Instrumental = Творительный
        Tvor = Творительный
        Tvoritelniy = Творительный

        Prepositional = Предложный
        Pred = Предложный
        Predlojney = Предложный
        Predlojanyi = Предложный
    End Enum

End Namespace
