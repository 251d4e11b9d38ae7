Imports System.drawing.printing

Imports TXTextControl.ViewMode
Imports TXTextControl.ApplicationFields
Imports TXTextControl.SectionType

Imports TXTextControl.ImageDisplay
Imports TXTextControl.WrapText
Imports TXTextControl.ScaleMode

Imports TXTextControl.Orientation
Imports TXTextControl.TextFieldType
Imports TXTextControl.StreamType
Imports TXTextControl.SearchAttributeConstants
Imports TXTextControl.PageSize
Imports TXTextControl.LayoutMode
Imports TXTextControl.Colors


Imports RENLEVO

Imports FENBEFEN
Imports FENBEFEN.Enums
Namespace Reporting
Partial Module OutlineMenuBuilder
    ''' <summary>
    ''' Fills outline with three sections: analysis, graphics and tools. Each section holds topics,
    ''' and a topic either carries its own chapter list or holds a set of sub-topic links. The
    ''' closing loop then joins the links into each topic and the topics into each section. Each
    ''' Allocate count equals the number of items filled after it, counted from 1. Keep the two
    ''' equal when adding or removing an item. The parameter is ByRef, so the caller's variable
    ''' itself is updated even if OutputState is a value type.
    ''' </summary>
    Public Sub BuildOutlineMenu(ByRef outline As Edition.OutputState, ByVal showExtras As Boolean)
        ' i, ii and ij are always incremented just before use, so each first section, topic and
        ' link lands at index 1.
        Dim i As Integer = 0
        ' ii is the topic index inside the current section. Each section sets it to 0 first. After
        ' the last ii = ii + 1 of a section, ii equals that section's topic count: 29 for
        ' analysis, 28 or 29 for graphics, and 3 for tools.
        Dim ii As Integer
        ' ij is the link index inside the current topic and only matters between a topic's
        ' Allocate and the next topic. VB starts an unassigned Integer local at 0, but each link
        ' group sets ij to 0 itself, so no group depends on that default.
        Dim ij As Integer


        ' The sections are filled in the order analysis, graphics, tools, so they sit at
        ' Children(1), Children(2) and Children(3). In the roll-up, each section's Target is built
        ' only from its own topics, so changing one section never shifts the content of another.
        outline.Allocate(3)

        ' i is increased once per section, so it takes the values 1, 2 and 3 in turn.
        i = i + 1
        ii = 0
        ' A title is whatever StringTable.GetString returns for its key. Items that share a key,
        ' such as 201070, 201259 or 201747 further down, show the same title text even where their
        ' chapter lists differ.
        outline.Children(i).Title = StringTable.GetString(200685)
        ' Position gives each section a different _OutLineTop member: Analysis here, Graphics for
        ' the second section and Tools for the third. The roll-up finds sections by index and does
        ' not read Position.
        outline.Children(i).Position = _OutLineTop.Analysis

        ' 29 topics. Six of them hold sub-topic links and get no Destination of their own here;
        ' the closing loop builds theirs from the links.
        outline.Children(i).Allocate(29)
        ' Every topic follows the same pattern: increase ii, set Title, then either set
        ' Destination directly or Allocate links and fill them. Destination is the string
        ' JoinToString returns for the whole array, which is passed in the order written.
        ii = ii + 1
        ' The roll-up reads only Destination, Links, Depth, Index and Target, never Title. Titles
        ' therefore have no effect on the strings it builds.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(200858)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {5, 301, 430, 429, 1, 2, 427, 108, 4, 27, 262, 106})
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(200995)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {370, 372, 371, 24, 393, 397, 153, 373, 382, 157, 286, 15, 96, 136, 171})
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201014)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {7, 6, 8, 9, 10, 282})
        ii = ii + 1
        ' This is Entries(4) of the analysis section, the first of its six topics that hold links.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201047)
        ' Ten links follow. This topic's Destination is left to the closing loop.
        outline.Children(i).Entries(ii).Allocate(10)
        ' ij is reset before every topic's links so they start at index 1 again.
        ij = 0
        ' Each link follows the same pattern as a topic: increase ij, set Title, set Destination.
        ' Every link of this topic passes a one-element array, so each piece of the rolled-up
        ' Destination is JoinToString of a single chapter.
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580176)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {374})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580269)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {153})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(607769)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {56})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(707795)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {303})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(918960)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {302})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1407390)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {44})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580336)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {49})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1491290)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {307})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1436317)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {121})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1556713)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {398})

        ' Entries(5). This topic again sets Destination directly, so the roll-up leaves its value
        ' exactly as built here.
        ii = ii + 1
        ' The VB If operator evaluates only the branch it picks. When showExtras is False, the
        ' extra string is never fetched from StringTable and an empty string is joined in its
        ' place. The same holds for every If(showExtras, ...) below.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201070)
        ' With showExtras, the extra table string is put in front with nothing between it and the
        ' joined numbers. Without it, the value is just the joined list.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1580403), "") + JoinToString(New Integer() {177, 394, 306, 17, 18, 20, 356, 15, 13, 14, 11, 19})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201097)
        ' Entries(6). The list shares 24, 393 and 397 with topic 2 and 106 with topic 1. Each
        ' topic gets its own array, so one chapter can appear under many topics, and editing one
        ' array does not change another.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {24, 393, 397, 424, 164, 166, 300, 23, 287, 311, 331, 106, 261, 186, 165})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201142)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {304, 104, 29, 99, 30, 31, 32, 33, 86, 105, 27, 28})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201185)
        ' Entries(8). Its list ends with 377, 379, 378 and 182, the same four chapters the two
        ' 201747 topics pass.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {172, 175, 173, 174, 377, 379, 378, 182})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201218)
        ' Entries(9), six links. After the roll-up its Destination reads J(101) + sep + J(102) +
        ' sep + J(100) + sep + J(311) + sep + J(331) + sep + J(nine-chapter list). Here J is
        ' JoinToString and sep is StringTable.GetString(37148), giving six pieces and five
        ' separators.
        outline.Children(i).Entries(ii).Allocate(6)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1427124)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {101})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1427792)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {102})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1426620)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {100})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1492963)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {311})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(623911)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {331})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(599257)
        ' This last link passes nine chapters at once. The graphics topic titled 599257 later uses
        ' the same nine numbers, in the same order, as its own Destination.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {340, 341, 345, 343, 344, 346, 347, 342, 348})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201259)
        ' The extras wrap the list on both sides here. The 201282 topic further down repeats the
        ' same title, list and extras by hand, so a change to one has to be made to the other.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1580420), "") + JoinToString(New Integer() {34, 36, 43, 35, 37, 42, 38, 39, 40, 41, 318, 334}) + If(showExtras, StringTable.GetString(1580437), "")

        ' Entries(11). With showExtras False, topics 10, 11 and 12 reduce to their plain joined
        ' lists. The flag only adds fixed strings around them and never changes which chapters
        ' appear.
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201305)
        ' Only the leading extra applies here, the same string as the previous topic's prefix.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1580420), "") + JoinToString(New Integer() {49, 50})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201332)
        ' The extra is added after the list here, not before it.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {179, 181, 180, 178}) + If(showExtras, StringTable.GetString(1580454), "")

        ' Entries(13). Its list shares 307, 121, 311 and 331 with single-chapter links in topics 4
        ' and 9. Those chapters reach the menu both through this topic and through those links.
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201359)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {307, 308, 395, 121, 311, 331})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201394)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {288, 201, 202, 203})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201419)
        ' Entries(15). Its 155 and 154 are exactly what the 201419 link of topic 28 passes. That
        ' link's title key is this topic's, but with two of its eleven chapters.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {48, 53, 44, 47, 46, 155, 154, 4, 45, 3, 52})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201462)
        ' Entries(16). Chapter 262 is also the whole of the 349651 link in topic 17 and the last
        ' number of topic 1's list.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {262, 263})

        ii = ii + 1
        ' Entries(17), the largest link group. After the roll-up its Destination has 20 pieces
        ' joined by 19 separators.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201493)
        ' Twenty links. Several repeat a single chapter: 5 appears four times and 150 twice. The
        ' closing loop only concatenates, so repeats are kept, not merged.
        outline.Children(i).Entries(ii).Allocate(20)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(348822)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {305})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580469)
        ' Chapter 5 as a lone link. Three more links in this topic also pass only 5, each under
        ' its own title key.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {5})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580524)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {147})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580579)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {5})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(580006)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {5})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580602)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {1})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580643)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {150})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(349157)
        ' A link may name several chapters. This one passes 374 and 164, so its share of the
        ' topic's Destination is one JoinToString result, with no separator from the roll-up
        ' inside it.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {374, 164})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(586314)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {12, 24, 331, 186})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580682)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {5})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(986568)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {150})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580721)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {12, 316, 414, 317, 145, 415, 416, 417})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(736429)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {339, 164, 305})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(349651)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {262})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(798143)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {51, 21, 12, 153, 177, 306, 155, 154, 150})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(201747)
        ' This link reuses the 201747 title key but passes only 377, 379 and 378. The 201747
        ' topics, in analysis and in graphics, add 182 as well.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {377, 379, 378})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580802)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {334})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580877)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {51, 21})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580920)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {374, 56, 153})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(597072)
        ' Link 20 passes, in the same order, the chapters of the first two links of topic 28: 51,
        ' 411, 412, 413 and then 21, 313, 410, 312.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {51, 411, 412, 413, 21, 313, 410, 312})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201520)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {361, 84, 362, 363, 365, 368, 369, 366, 367, 364, 380})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201559)
        ' Four links. The closing loop turns them into L1 + sep + L2 + sep + L3 + sep + L4: three
        ' separators for four links, none after the last.
        outline.Children(i).Entries(ii).Allocate(4)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1415247)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {57, 418, 419, 420})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1580971)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {332, 335, 336, 338, 337, 425, 426})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581026)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {339, 351, 349, 350})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581079)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {164, 166, 305, 3, 70})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201611)
        ' Entries(20). With 22 chapters, this is the longest directly set Destination in the
        ' method.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {321, 322, 323, 324, 325, 326, 328, 327, 329, 187, 352, 353, 354, 355, 334, 330, 333, 63, 85, 186, 375, 376})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201687)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {399, 356, 396, 186})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201726)
        ' Twelve links. Some reuse topic titles (201359, 201282) with a narrower chapter list than
        ' the topic of that title. The 1453969 and 1581236 links carry the same list.
        outline.Children(i).Entries(ii).Allocate(12)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581166)
        ' First of the twelve links. After the roll-up this topic's Destination has twelve pieces
        ' and eleven separators.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {153, 302, 396})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1446040)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {157, 382, 98, 263, 28, 97, 158, 373, 286, 430, 429, 427, 156})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1551324)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {390, 381, 46, 83, 161})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1453969)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {162, 103, 421, 422, 423, 83})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581215)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {160, 389, 383, 386, 384})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(201359)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {308, 395})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1477917)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {263})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1076621)
        ' Nine of these ten chapters are also in the analysis 201070 topic's list; 318 is not.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {15, 177, 306, 20, 394, 17, 18, 318, 13, 14})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581236)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {162, 103, 421, 422, 423, 83})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(646720)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {54, 61, 159, 58, 381, 162, 46, 384, 390, 383, 160})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(201282)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {286, 318})

        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1334182)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {385})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201826)
        ' Same list and extras suffix as the 201791 topic below; the two are kept equal by hand.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {147, 150, 151, 162, 103, 421, 422, 423, 101, 102, 100, 70, 83, 186, 426, 139, 184}) + If(showExtras, StringTable.GetString(1581263), "")

        ii = ii + 1
        ' Entries(24). Its title key and four chapters match the graphics 201747 topic, which sits
        ' at Entries(23) without showExtras or Entries(24) with it.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201747)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {377, 379, 378, 182})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201768)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {164, 166, 305, 393, 397, 424, 425, 426, 3, 49, 23, 165})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201791)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {147, 150, 151, 162, 103, 421, 422, 423, 101, 102, 100, 70, 83, 186, 426, 139, 184}) + If(showExtras, StringTable.GetString(1581263), "")

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201282)
        ' Duplicate of the 201259 topic above, including both extras.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1580420), "") + JoinToString(New Integer() {34, 36, 43, 35, 37, 42, 38, 39, 40, 41, 318, 334}) + If(showExtras, StringTable.GetString(1580437), "")

        ii = ii + 1
        ' Entries(28), the last analysis topic with links. Its rolled-up Destination has seven
        ' pieces and six separators.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(200980)
        ' Seven links. The 201419 and 201359 links reuse topic titles but point at only part of
        ' those topics' chapters.
        outline.Children(i).Entries(ii).Allocate(7)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581278)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {51, 411, 412, 413})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581299)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {21, 313, 410, 312})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581328)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {12, 16, 316, 414, 317, 430, 301})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581351)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {145, 415, 416, 417})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(201419)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {155, 154})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(201359)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {307})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1023214)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {27})

        ii = ii + 1
        ' Entries(29), the last analysis topic, which uses up the 29 slots of the Allocate above.
        ' Its list equals the 1581079 link of topic 19: 164, 166, 305, 3, 70.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201582)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {164, 166, 305, 3, 70})

        ' Second section. ii restarts at 0 so its topics count from 1 again.
        i = i + 1
        ii = 0
        ' Title and Position for the second section are set before its topic count is chosen. The
        ' Allocate below depends only on showExtras.
        outline.Children(i).Title = StringTable.GetString(200741)
        outline.Children(i).Position = _OutLineTop.Graphics

        ' With showExtras, one more topic is placed first, which moves every later topic down one
        ' index. That is why the count is 29 here and 28 otherwise. Its Destination is a table
        ' string used as is, not a joined list.
        If showExtras Then
            ' Allocate runs once in each branch, before any entry of the section is written, so
            ' the count is fixed before the shared topics below fill it.
            outline.Children(i).Allocate(29)
            ' ii is increased inside the branch. The shared code below therefore continues from 1
            ' when showExtras is True and from 0 when it is False.
            ii = ii + 1
            outline.Children(i).Entries(ii).Title = StringTable.GetString(200403)
            ' In the roll-up this string goes unchanged into the section's Target, ahead of every
            ' other graphics topic.
            outline.Children(i).Entries(ii).Destination = StringTable.GetString(200451)
        Else
            outline.Children(i).Allocate(28)
        End If

        ' Entries(1) without extras and Entries(2) with them. Every graphics index below is one
        ' higher when showExtras is True.
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1423304)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {87, 109, 309, 310, 63})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(62899)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {307})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(806502)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {74, 110, 116, 117})

        ii = ii + 1
        ' After the roll-up this Destination is J(261) + sep + J(261) + sep + J(89), where J is
        ' JoinToString and sep is StringTable.GetString(37148). Chapter 261 therefore appears
        ' twice.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1581396)
        ' Three links; the first two point at the same chapter.
        outline.Children(i).Entries(ii).Allocate(3)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581435)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {261})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581474)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {261})
        ij = ij + 1
        ' The 1182419 title key and chapter 89 recur as a standalone graphics topic further down,
        ' so this link and that topic lead to the same chapter.
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1182419)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {89})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(317388)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {75, 92, 28})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201070)
        ' The 201070 title is reused from the analysis section, but with a shorter list.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1580403), "") + JoinToString(New Integer() {177, 306, 19, 11})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(351518)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {6, 282})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1421345)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {82, 114, 116, 117})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(182241)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {76, 112, 116, 117})

        ii = ii + 1
        ' Chapters 116 and 117 also end the lists of the 806502, 1421345, 182241 and 844881
        ' topics, and appear inside the 748428 list.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1423418)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {88, 111, 391, 392, 387, 388, 116, 117})

        ii = ii + 1
        ' Graphics topic 11, or 12 with showExtras. It shares its title key with the analysis
        ' topic that joins 34 to 43 in one list, but here those chapters are spread across
        ' separate links.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201259)
        ' With showExtras, one table-string link goes first and the count rises from 11 to 12. ij
        ' is reset in both branches because the shared links below continue from whatever ij
        ' holds.
        If showExtras Then
            outline.Children(i).Entries(ii).Allocate(12)
            ij = 0
            ij = ij + 1
            outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(200344)
            outline.Children(i).Entries(ii).Links(ij).Destination = StringTable.GetString(200388)
        Else
            outline.Children(i).Entries(ii).Allocate(11)
            ij = 0
        End If
        ' From here both branches run the same eleven links. With showExtras they fill Links(2) to
        ' Links(12); without it they fill Links(1) to Links(11).
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(607521)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35, 34, 36, 43})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581495)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {37})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(605639)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35, 37, 42, 43})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(605825)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {38})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581542)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {34, 36, 38, 39, 40, 41})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(881097)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {333})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581571)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581630)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {42})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581655)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {334})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581678)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {153, 157, 382, 286, 158, 159})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581727)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {42, 43})

        ii = ii + 1
        ' The extra goes before the list here.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(200464)
        ' The four chapters equal the analysis 201332 topic's list. Here the extra uses a
        ' different key and comes first, while there it comes last.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1581756), "") + JoinToString(New Integer() {179, 181, 180, 178})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1386123)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {11})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1581771)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {282, 92, 75})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(748428)
        ' Besides 116 and 117, this list carries 261, the chapter both first links of the 1581396
        ' topic point at.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {78, 176, 115, 116, 117, 261, 330})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201849)
        ' The extra goes before the single chapter.
        outline.Children(i).Entries(ii).Destination = If(showExtras, StringTable.GetString(1581790), "") + JoinToString(New Integer() {150})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1435742)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {118, 119, 314, 315})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1151076)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {120})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(844881)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {79, 113, 116, 117})

        ii = ii + 1
        ' Same title key and single chapter 89 as the third link of the 1581396 topic.
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1182419)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {89})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(599257)
        ' Same nine chapters, in the same order, as the 599257 link of the analysis topic with six
        ' links.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {340, 341, 345, 343, 344, 346, 347, 342, 348})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201642)
        ' Eighteen chapters, many shared with the analysis 201611 topic's 22. Each is its own
        ' array, so editing one leaves the other unchanged.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {321, 322, 323, 324, 325, 326, 327, 328, 329, 187, 352, 353, 354, 355, 330, 333, 63, 334})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201747)
        ' Same title key and four chapters as the analysis 201747 topic.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {377, 379, 378, 182})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(844961)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {81, 91, 387, 388, 107, 19, 333})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1499966)
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {319, 320})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1581805)
        ' Same three chapters as the 317388 topic, in a different order: 92, 75, 28 here and 75,
        ' 92, 28 there.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {92, 75, 28})

        ' This link set copies the 201259 topic's above, including the optional first link; change
        ' both together.
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(201282)
        ' ij has to be reset in both branches. The topics between the 201259 group and this one
        ' hold no links, so ij still holds 12 with showExtras or 11 without. Without the reset,
        ' the first link here would go past the allocated range.
        If showExtras Then
            outline.Children(i).Entries(ii).Allocate(12)
            ij = 0
            ij = ij + 1
            outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(200344)
            outline.Children(i).Entries(ii).Links(ij).Destination = StringTable.GetString(200388)
        Else
            outline.Children(i).Entries(ii).Allocate(11)
            ij = 0
        End If
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(607521)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35, 34, 36, 43})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581495)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {37})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(605639)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35, 37, 42, 43})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(605825)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {38})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581542)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {34, 36, 38, 39, 40, 41})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(881097)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {333})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581571)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {35})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581630)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {42})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581655)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {334})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581678)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {153, 157, 382, 286, 158, 159})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581727)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {42, 43})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1581832)
        ' Last graphics topic: Entries(28), or Entries(29) with showExtras. This matches the two
        ' Allocate counts chosen at the top of the section.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {91, 92, 309, 310, 314, 315})

        ' Third section. ii restarts at 0 for its topics.
        i = i + 1
        ii = 0
        outline.Children(i).Title = StringTable.GetString(351889)
        outline.Children(i).Position = _OutLineTop.Tools

        ' Three topics. The middle one holds ten links instead of a Destination.
        outline.Children(i).Allocate(3)
        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(1581849)
        ' Chapter 139 also sits in the long lists of the analysis 201826 and 201791 topics.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {72, 138, 144, 137, 139})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(199037)
        ' Seven of the ten links pass one chapter each. The 878172, 1581872 and 1581937 links pass
        ' three each.
        outline.Children(i).Entries(ii).Allocate(10)
        ij = 0
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(878172)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {300, 301, 302})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1475718)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {260})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(714341)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {93})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1396121)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {23})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1492963)
        ' Same title key and chapter 311 as the fourth link of the analysis topic with six links.
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {311})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(697442)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {287})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581872)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {299, 297, 298})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1555657)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {397})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1581937)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {424, 425, 426})
        ij = ij + 1
        outline.Children(i).Entries(ii).Links(ij).Title = StringTable.GetString(1468013)
        outline.Children(i).Entries(ii).Links(ij).Destination = JoinToString(New Integer() {184})

        ii = ii + 1
        outline.Children(i).Entries(ii).Title = StringTable.GetString(200967)
        ' Entries(3), the last slot of Allocate(3). At this point every item has been filled, so
        ' the roll-up below can run.
        outline.Children(i).Entries(ii).Destination = JoinToString(New Integer() {200})

        ' Roll-up, run only after every item is filled. It reuses ii for the section, i for the
        ' topic and ij for the link, a different role for each name than above. It appends onto
        ' existing values, so a second pass over the same outline would repeat every link.
        For ii = 1 To outline.Depth
            ' outline.Depth is used as the section count here, so only sections up to Depth get a
            ' Target. Topics are visited in index order from 1 to Index, and Target lists them in
            ' that order. With showExtras, the graphics Target therefore starts with the 200451
            ' string.
            For i = 1 To outline.Children(ii).Index
                ' Topics with no links skip this loop and keep the Destination set above. For a
                ' topic with links, the first link goes straight after any Destination it already
                ' has, with no separator in between. That is why no topic here is given both.
                For ij = 1 To outline.Children(ii).Entries(i).Depth
                    ' A topic's Destination grows one link at a time, in Links index order. For
                    ' analysis topic 4 the result is J(374) + sep + J(153) + sep + ... + J(398):
                    ' ten pieces and nine separators, where J is JoinToString.
                    outline.Children(ii).Entries(i).Destination = outline.Children(ii).Entries(i).Destination + outline.Children(ii).Entries(i).Links(ij).Destination
                    ' The 37148 string goes only between links, never after the last one.
                    If ij <> outline.Children(ii).Entries(i).Depth Then
                        ' Key 37148 is the same separator used between topics at the section
                        ' level. In Target, a boundary between links looks the same as a boundary
                        ' between topics.
                        outline.Children(ii).Entries(i).Destination = outline.Children(ii).Entries(i).Destination + StringTable.GetString(37148)
                    End If
                Next
                ' Each topic's finished Destination is appended to the section's Target, separated
                ' the same way. Example: the tools section gives T1 + sep + T2 + sep + T3, where
                ' T2 is its ten links joined with nine separators.
                outline.Children(ii).Target = outline.Children(ii).Target + outline.Children(ii).Entries(i).Destination
                ' This check is what keeps the separator from following a section's last topic.
                ' Without it, each section's Target would end with a trailing 37148 string.
                If i <> outline.Children(ii).Index Then
                    outline.Children(ii).Target = outline.Children(ii).Target + StringTable.GetString(37148)
                End If
            Next
        Next
    End Sub

End Module
End Namespace
