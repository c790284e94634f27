-- The links module's schema. PostgreSQL stands in for SQL Server here, so the five procedures are
-- functions, taking the data provider's values in the provider's order.
CREATE TABLE IF NOT EXISTS CLinkCategories (
    CategoryId integer PRIMARY KEY,
    CategoryName text NOT NULL
);

CREATE TABLE IF NOT EXISTS CLinks (
    ItemID serial PRIMARY KEY,
    ModuleID integer NOT NULL,
    CategoryId integer,
    CreatedByUser text,
    Title text,
    Url text,
    ImageUrl text,
    ViewOrder integer,
    Description text,
    TrackClicks boolean NOT NULL DEFAULT false
);

-- A link with no category gets the CategoryName ''.
CREATE OR REPLACE VIEW CLinksWithCategory AS
    SELECT l.*, COALESCE(c.CategoryName, '') AS CategoryName
    FROM CLinks l LEFT JOIN CLinkCategories c ON c.CategoryId = l.CategoryId;

CREATE OR REPLACE FUNCTION AddCLink(pModuleID integer, pCategoryId integer, pCreatedByUser text, pTitle text, pUrl text, pImageUrl text, pViewOrder integer, pDescription text)
RETURNS integer LANGUAGE sql AS $$
    INSERT INTO CLinks (ModuleID, CategoryId, CreatedByUser, Title, Url, ImageUrl, ViewOrder, Description)
    VALUES (pModuleID, pCategoryId, pCreatedByUser, pTitle, pUrl, pImageUrl, pViewOrder, pDescription)
    RETURNING ItemID
$$;

CREATE OR REPLACE FUNCTION GetCLinks(pModuleID integer)
RETURNS SETOF CLinksWithCategory LANGUAGE sql AS $$
    SELECT * FROM CLinksWithCategory WHERE ModuleID = pModuleID ORDER BY ViewOrder, ItemID
$$;

CREATE OR REPLACE FUNCTION GetCLink(pItemID integer, pModuleID integer)
RETURNS SETOF CLinksWithCategory LANGUAGE sql AS $$
    SELECT * FROM CLinksWithCategory WHERE ItemID = pItemID AND ModuleID = pModuleID
$$;

CREATE OR REPLACE FUNCTION UpdateCLink(pItemID integer, pCategoryId integer, pCreatedByUser text, pTitle text, pUrl text, pImageUrl text, pViewOrder integer, pDescription text)
RETURNS void LANGUAGE sql AS $$
    UPDATE CLinks SET CategoryId = pCategoryId, CreatedByUser = pCreatedByUser, Title = pTitle, Url = pUrl,
        ImageUrl = pImageUrl, ViewOrder = pViewOrder, Description = pDescription
    WHERE ItemID = pItemID
$$;

CREATE OR REPLACE FUNCTION DeleteCLink(pItemID integer)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM CLinks WHERE ItemID = pItemID
$$;
